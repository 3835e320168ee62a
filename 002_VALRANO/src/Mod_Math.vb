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

    ''' <summary>Sorts A ascending, or descending when Descending (the callers that pass True read levels top down).</summary>
    Public Sub Array_Sort(ByRef A() As Double, Optional ByVal Descending As Boolean = False)
        If A Is Nothing Then Exit Sub
        Array.Sort(A)
        If Descending Then Array.Reverse(A)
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
    ''' <summary>
    ''' Angle from the +X axis of the point (X1, Y1) seen from (X2, Y2), that is of the vector
    ''' (X1 - X2, Y1 - Y2), in radians from 0 to 2π: callers pass the far point first and the
    ''' reference second, or a vector and (0, 0). The node forms give the direction from N1 to N2.
    ''' </summary>
    Public Function FindAnglefromX(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double) As Double
        Dim A As Double = Math.Atan2(Y1 - Y2, X1 - X2)
        If A < 0.0# Then A += 2.0# * Math.PI
        Return A
    End Function
    Public Function FindAnglefromX(ByRef N1 As MOD_Draw2DPlan.NODE, ByRef N2 As MOD_Draw2DPlan.NODE) As Double
        Return FindAnglefromX(N2.X, N2.Y, N1.X, N1.Y)
    End Function
    Public Function FindAnglefromX(ByRef N1 As MOD_RC_Slab.Node3D, ByRef N2 As MOD_RC_Slab.Node3D) As Double
        Return FindAnglefromX(N2.X, N2.Y, N1.X, N1.Y)
    End Function
    Public Function FindAnglefromX(ByRef N1 As sNodeCl, ByRef N2 As sNodeCl) As Double
        Return FindAnglefromX(N2.x, N2.y, N1.x, N1.y)
    End Function

    ''' <summary>
    ''' The angle at the first point (X1, Y1) between the directions to the second and to the third
    ''' point, in radians from 0 to π.
    ''' </summary>
    Public Function FindAngle_From3Points(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal X3 As Double, ByVal Y3 As Double) As Double
        Dim A As Double = Math.Abs(FindAnglefromX(X1, Y1, X2, Y2) - FindAnglefromX(X1, Y1, X3, Y3))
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

    ''' <summary>
    ''' True when the two nodes stand at the same place in plan: X and Y equal after rounding to 3
    ''' decimals when Rounded, else within 1E-6.
    ''' </summary>
    Public Function NodesMatchPlan(ByRef N1 As MOD_Draw2DPlan.NODE, ByRef N2 As MOD_Draw2DPlan.NODE, Optional ByVal Rounded As Boolean = False) As Boolean
        If Rounded Then Return Math.Round(N1.X, 3) = Math.Round(N2.X, 3) AndAlso Math.Round(N1.Y, 3) = Math.Round(N2.Y, 3)
        Return Math.Abs(N1.X - N2.X) <= 0.000001 AndAlso Math.Abs(N1.Y - N2.Y) <= 0.000001
    End Function

    ''' <summary>True when X and Y of the two points are equal after rounding to Decimals digits.</summary>
    Public Function PointsMatch(ByRef P1 As Dpoint, ByRef P2 As Dpoint, ByVal Decimals As Integer) As Boolean
        Return Math.Round(P1.X, Decimals) = Math.Round(P2.X, Decimals) AndAlso Math.Round(P1.Y, Decimals) = Math.Round(P2.Y, Decimals)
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
    ''' Expresses the points in axes whose x axis points at ThetaDeg (degrees from +X) through
    ''' (X0, Y0): x' = (X - X0)·cosθ + (Y - Y0)·sinθ, y' = -(X - X0)·sinθ + (Y - Y0)·cosθ. With
    ''' MoveOrigin the results are these local values; otherwise (X0, Y0) is added back, so the
    ''' points are only turned about (X0, Y0) and keep its coordinates as reference.
    ''' </summary>
    Public Sub TransformCoordinatesXref(ByRef X() As Double, ByRef Y() As Double, ByVal X0 As Double, ByVal Y0 As Double, ByVal ThetaDeg As Double, ByVal MoveOrigin As Boolean)
        If X Is Nothing OrElse Y Is Nothing Then Exit Sub
        For i As Integer = 0 To Math.Min(X.GetUpperBound(0), Y.GetUpperBound(0))
            TransformPoint(X(i), Y(i), X0, Y0, ThetaDeg, MoveOrigin)
        Next
    End Sub
    Public Sub TransformCoordinatesXrefNodes(ByRef L As List(Of MOD_RC_Slab.Node3D), ByVal X0 As Double, ByVal Y0 As Double, ByVal ThetaDeg As Double, ByVal MoveOrigin As Boolean)
        If L Is Nothing Then Exit Sub
        For Each N As MOD_RC_Slab.Node3D In L
            TransformPoint(N.X, N.Y, X0, Y0, ThetaDeg, MoveOrigin)
        Next
    End Sub
    Private Sub TransformPoint(ByRef X As Double, ByRef Y As Double, ByVal X0 As Double, ByVal Y0 As Double, ByVal ThetaDeg As Double, ByVal MoveOrigin As Boolean)
        Dim C As Double = Math.Cos(RAD(ThetaDeg)), S As Double = Math.Sin(RAD(ThetaDeg))
        Dim DX As Double = X - X0, DY As Double = Y - Y0
        X = DX * C + DY * S
        Y = -DX * S + DY * C
        If Not MoveOrigin Then X += X0 : Y += Y0
    End Sub

    ''' <summary>
    ''' The node reached from N by length L in plan direction A0 (radians from +X), sloping down by
    ''' AZ (radians below horizontal). With AlongMember, L is measured along the sloping member;
    ''' otherwise L is its plan length.
    ''' </summary>
    Public Function Return_NodeFromPolarRotation(ByRef N As MOD_Draw2DPlan.NODE, ByVal L As Double, ByVal A0 As Double, ByVal AZ As Double, ByVal AlongMember As Boolean) As MOD_Draw2DPlan.NODE
        Dim R As MOD_Draw2DPlan.NODE = N
        Dim LP As Double, DZ As Double
        If AlongMember Then
            LP = L * Math.Cos(AZ) : DZ = L * Math.Sin(AZ)
        Else
            LP = L : DZ = L * Math.Tan(AZ)
        End If
        R.X = N.X + LP * Math.Cos(A0)
        R.Y = N.Y + LP * Math.Sin(A0)
        R.Z = N.Z - DZ
        Return R
    End Function

    ''' <summary>Unit normal (N2 - N1) × (N3 - N1) of the plane through the three points; zero for a degenerate triangle.</summary>
    Public Function CalculateNormalFromTriangle(ByRef N1 As MOD_Draw2DPlan.NODE, ByRef N2 As MOD_Draw2DPlan.NODE, ByRef N3 As MOD_Draw2DPlan.NODE) As MOD_Draw2DPlan.NODE
        Dim ax As Double = N2.X - N1.X, ay As Double = N2.Y - N1.Y, az As Double = N2.Z - N1.Z
        Dim bx As Double = N3.X - N1.X, by As Double = N3.Y - N1.Y, bz As Double = N3.Z - N1.Z
        Dim R As New MOD_Draw2DPlan.NODE
        R.X = ay * bz - az * by
        R.Y = az * bx - ax * bz
        R.Z = ax * by - ay * bx
        Dim L As Double = Math.Sqrt(R.X ^ 2 + R.Y ^ 2 + R.Z ^ 2)
        If L > 0.0# Then R.X /= L : R.Y /= L : R.Z /= L
        Return R
    End Function

    ''' <summary>
    ''' NR becomes the point at plan distance L from N1 towards N2, its elevation interpolated.
    ''' With WithinSegment, False is returned (NR unchanged) when L lies outside 0 to the N1-N2
    ''' length; False too when N1 and N2 coincide in plan.
    ''' </summary>
    Public Function Find_NodeBetweenNodes(ByRef N1 As MOD_Draw2DPlan.NODE, ByRef N2 As MOD_Draw2DPlan.NODE, ByVal L As Double, ByRef NR As MOD_Draw2DPlan.NODE, ByVal WithinSegment As Boolean) As Boolean
        Dim D As Double = Node_DistancePlan(N1, N2)
        If D = 0.0# Then Return False
        If WithinSegment AndAlso (L < 0.0# OrElse L > D) Then Return False
        Dim t As Double = L / D
        NR.X = N1.X + t * (N2.X - N1.X)
        NR.Y = N1.Y + t * (N2.Y - N1.Y)
        NR.Z = N1.Z + t * (N2.Z - N1.Z)
        Return True
    End Function
    ''' <summary>As Find_NodeBetweenNodes, with L measured in space along N1-N2; NR becomes a new node.</summary>
    Public Function Find_NodeBetweenNodes3D(ByRef N1 As MOD_RC_Slab.Node3D, ByRef N2 As MOD_RC_Slab.Node3D, ByVal L As Double, ByRef NR As MOD_RC_Slab.Node3D, ByVal WithinSegment As Boolean) As Boolean
        Dim D As Double = Node_Distance(N1, N2)
        If D = 0.0# Then Return False
        If WithinSegment AndAlso (L < 0.0# OrElse L > D) Then Return False
        Dim t As Double = L / D
        NR = New MOD_RC_Slab.Node3D With {.X = N1.X + t * (N2.X - N1.X), .Y = N1.Y + t * (N2.Y - N1.Y), .Z = N1.Z + t * (N2.Z - N1.Z)}
        Return True
    End Function

    ''' <summary>Perpendicular distance of (Xp, Yp) from the line through (X0, Y0) at plan angle Theta.</summary>
    Public Function PointDistanceToLine(ByVal X0 As Double, ByVal Y0 As Double, ByVal Theta As Double, ByVal Xp As Double, ByVal Yp As Double) As Double
        Return Math.Abs(-(Xp - X0) * Math.Sin(Theta) + (Yp - Y0) * Math.Cos(Theta))
    End Function

    ''' <summary>True when P lies to the left of the line through N directed at plan angle Theta.</summary>
    Public Function PointIsLeft(ByRef N As MOD_Draw2DPlan.NODE, ByVal Theta As Double, ByRef P As MOD_Draw2DPlan.NODE) As Boolean
        Return Math.Cos(Theta) * (P.Y - N.Y) - Math.Sin(Theta) * (P.X - N.X) > 0.0#
    End Function

    ''' <summary>
    ''' True when P lies in the strip between the two parallel lines through N0 and M0 with plan
    ''' direction Theta (boundaries included).
    ''' </summary>
    Public Function PointIsWithinStrip(ByRef N0 As MOD_RC_Slab.Node3D, ByRef M0 As MOD_RC_Slab.Node3D, ByVal Theta As Double, ByRef P As MOD_RC_Slab.Node3D) As Boolean
        Dim S As Double = Math.Sin(Theta), C As Double = Math.Cos(Theta)
        Dim D1 As Double = -(P.X - N0.X) * S + (P.Y - N0.Y) * C
        Dim D2 As Double = -(P.X - M0.X) * S + (P.Y - M0.Y) * C
        Return D1 * D2 <= 0.0#
    End Function

    ''' <summary>
    ''' When the projection of P on the line N1-N2 falls within the segment, the plan distance from
    ''' P to the segment; otherwise -1.
    ''' </summary>
    Public Function PointIntersectionWithinLineDistanceProjection(ByRef N1 As MOD_Draw2DPlan.NODE, ByRef N2 As MOD_Draw2DPlan.NODE, ByRef P As MOD_Draw2DPlan.NODE) As Double
        Dim DX As Double = N2.X - N1.X, DY As Double = N2.Y - N1.Y
        Dim L2 As Double = DX * DX + DY * DY
        If L2 = 0.0# Then Return -1.0#
        Dim t As Double = ((P.X - N1.X) * DX + (P.Y - N1.Y) * DY) / L2
        If t < 0.0# OrElse t > 1.0# Then Return -1.0#
        Return Math.Sqrt((P.X - (N1.X + t * DX)) ^ 2 + (P.Y - (N1.Y + t * DY)) ^ 2)
    End Function

    ''' <summary>
    ''' Projection (Xr, Yr) of (Xp, Yp) on the line through (X0, Y0) at plan angle Theta. The base
    ''' point is given Y first (Y0, X0), as all callers pass it. Always True.
    ''' </summary>
    Public Function FindProjectionPointToLine(ByVal Y0 As Double, ByVal X0 As Double, ByVal Theta As Double, ByVal Xp As Double, ByVal Yp As Double, ByRef Xr As Double, ByRef Yr As Double) As Boolean
        Projection_PointToLine(X0, Y0, Theta, Xp, Yp, Xr, Yr)
        Return True
    End Function

    ''' <summary>Projection (Xr, Yr) of (Xp, Yp) on the line through (X0, Y0) at plan angle Theta.</summary>
    Public Sub Projection_PointToLine(ByVal X0 As Double, ByVal Y0 As Double, ByVal Theta As Double, ByVal Xp As Double, ByVal Yp As Double, ByRef Xr As Double, ByRef Yr As Double)
        Dim C As Double = Math.Cos(Theta), S As Double = Math.Sin(Theta)
        Dim t As Double = (Xp - X0) * C + (Yp - Y0) * S
        Xr = X0 + t * C
        Yr = Y0 + t * S
    End Sub
    ''' <summary>Projection (Xr, Yr) of (Xp, Yp) on the line through (X1, Y1) and (X2, Y2); (X1, Y1) when they coincide.</summary>
    Public Sub Projection_PointToLine(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal Xp As Double, ByVal Yp As Double, ByRef Xr As Double, ByRef Yr As Double)
        If X1 = X2 AndAlso Y1 = Y2 Then Xr = X1 : Yr = Y1 : Exit Sub
        Projection_PointToLine(X1, Y1, FindAnglefromX(X1, Y1, X2, Y2), Xp, Yp, Xr, Yr)
    End Sub
#End Region

#Region "Lines and paths"
    Private Const GEOM_EPS As Double = 0.000000001

    ''' <summary>
    ''' Parameters of the crossing of the lines P1 + t·(P2 - P1) and P3 + u·(P4 - P3); False when
    ''' they are parallel.
    ''' </summary>
    Private Function LineParams(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal X3 As Double, ByVal Y3 As Double, ByVal X4 As Double, ByVal Y4 As Double, ByRef t As Double, ByRef u As Double) As Boolean
        Dim DX1 As Double = X2 - X1, DY1 As Double = Y2 - Y1
        Dim DX2 As Double = X4 - X3, DY2 As Double = Y4 - Y3
        Dim Den As Double = DX1 * DY2 - DY1 * DX2
        Dim Scale As Double = Math.Sqrt(DX1 * DX1 + DY1 * DY1) * Math.Sqrt(DX2 * DX2 + DY2 * DY2)
        If Scale = 0.0# OrElse Math.Abs(Den) <= GEOM_EPS * Scale Then Return False
        t = ((X3 - X1) * DY2 - (Y3 - Y1) * DX2) / Den
        u = ((X3 - X1) * DY1 - (Y3 - Y1) * DX1) / Den
        Return True
    End Function

    Private Function InUnit(ByVal t As Double) As Boolean
        Return t >= -GEOM_EPS AndAlso t <= 1.0# + GEOM_EPS
    End Function

    ''' <summary>
    ''' True when the segments (X1, Y1)-(X2, Y2) and (X3, Y3)-(X4, Y4) meet (ends included); the
    ''' meeting point goes to (Xi, Yi). Parallel segments give False.
    ''' </summary>
    Public Function LineSegmentsIntesect(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal X3 As Double, ByVal Y3 As Double, ByVal X4 As Double, ByVal Y4 As Double, ByRef Xi As Double, ByRef Yi As Double) As Boolean
        Dim t, u As Double
        If Not LineParams(X1, Y1, X2, Y2, X3, Y3, X4, Y4, t, u) Then Return False
        If Not (InUnit(t) AndAlso InUnit(u)) Then Return False
        Xi = X1 + t * (X2 - X1)
        Yi = Y1 + t * (Y2 - Y1)
        Return True
    End Function
    ''' <summary>As above in plan for N1-N2 and N3-N4; NI gets the point, its Z interpolated along N1-N2.</summary>
    Public Function LineSegmentsIntesect(ByRef N1 As MOD_Draw2DPlan.NODE, ByRef N2 As MOD_Draw2DPlan.NODE, ByRef N3 As MOD_Draw2DPlan.NODE, ByRef N4 As MOD_Draw2DPlan.NODE, ByRef NI As MOD_Draw2DPlan.NODE) As Boolean
        Dim t, u As Double
        If Not LineParams(N1.X, N1.Y, N2.X, N2.Y, N3.X, N3.Y, N4.X, N4.Y, t, u) Then Return False
        If Not (InUnit(t) AndAlso InUnit(u)) Then Return False
        NI.X = N1.X + t * (N2.X - N1.X)
        NI.Y = N1.Y + t * (N2.Y - N1.Y)
        NI.Z = N1.Z + t * (N2.Z - N1.Z)
        Return True
    End Function

    ''' <summary>
    ''' True when the two segments meet at a point that, rounded to Decimals digits, is neither end
    ''' of the first segment.
    ''' </summary>
    Public Function LineSegmentsIntersectLine1InMiddle(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal X3 As Double, ByVal Y3 As Double, ByVal X4 As Double, ByVal Y4 As Double, ByVal Decimals As Integer) As Boolean
        Dim Xi, Yi As Double
        If Not LineSegmentsIntesect(X1, Y1, X2, Y2, X3, Y3, X4, Y4, Xi, Yi) Then Return False
        Dim xr As Double = Math.Round(Xi, Decimals), yr As Double = Math.Round(Yi, Decimals)
        If xr = Math.Round(X1, Decimals) AndAlso yr = Math.Round(Y1, Decimals) Then Return False
        If xr = Math.Round(X2, Decimals) AndAlso yr = Math.Round(Y2, Decimals) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' True when the line through (X0, Y0) with slope M (dy/dx; an infinite M is a vertical line)
    ''' crosses the segment (X1, Y1)-(X2, Y2); the crossing goes to (Xi, Yi).
    ''' </summary>
    Public Function LinesIntersect(ByVal X0 As Double, ByVal Y0 As Double, ByVal M As Double, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByRef Xi As Double, ByRef Yi As Double) As Boolean
        Dim XB As Double, YB As Double
        If Double.IsInfinity(M) OrElse Double.IsNaN(M) Then
            XB = X0 : YB = Y0 + 1.0#
        Else
            XB = X0 + 1.0# : YB = Y0 + M
        End If
        Dim t, u As Double
        If Not LineParams(X1, Y1, X2, Y2, X0, Y0, XB, YB, t, u) Then Return False
        If Not InUnit(t) Then Return False
        Xi = X1 + t * (X2 - X1)
        Yi = Y1 + t * (Y2 - Y1)
        Return True
    End Function

    ''' <summary>
    ''' Crossing (Xi, Yi) of the line through (X1, Y1) with slope M1 and the line through (X2, Y2)
    ''' with slope M2. A non-zero M1_INF (M2_INF) makes that line vertical. False when parallel.
    ''' </summary>
    Public Function LinesInfiniteIntersect(ByVal X1 As Double, ByVal Y1 As Double, ByVal M1 As Double, ByVal M1_INF As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal M2 As Double, ByVal M2_INF As Double, ByRef Xi As Double, ByRef Yi As Double) As Boolean
        Dim V1 As Boolean = M1_INF <> 0.0#, V2 As Boolean = M2_INF <> 0.0#
        If V1 AndAlso V2 Then Return False
        If V1 Then Xi = X1 : Yi = Y2 + M2 * (X1 - X2) : Return True
        If V2 Then Xi = X2 : Yi = Y1 + M1 * (X2 - X1) : Return True
        If Math.Abs(M1 - M2) < GEOM_EPS Then Return False ' parallel (slopes equal to rounding)
        Xi = (Y2 - Y1 + M1 * X1 - M2 * X2) / (M1 - M2)
        Yi = Y1 + M1 * (Xi - X1)
        Return True
    End Function
    ''' <summary>As above, the first line vertical when M1Vertical, the second always of slope M2.</summary>
    Public Function LinesInfiniteIntersect(ByVal X1 As Double, ByVal Y1 As Double, ByVal M1 As Double, ByVal M1Vertical As Boolean, ByVal X2 As Double, ByVal Y2 As Double, ByVal M2 As Double, ByRef Xi As Double, ByRef Yi As Double) As Boolean
        Return LinesInfiniteIntersect(X1, Y1, M1, If(M1Vertical, -1.0#, 0.0#), X2, Y2, M2, 0.0#, Xi, Yi)
    End Function

    ''' <summary>
    ''' True when the line through (X0, Y0) at plan angle Theta meets the circle of centre
    ''' (Xc, Yc) and radius R; (Xi, Yi) gets the middle of the chord (the foot of the
    ''' perpendicular from the centre).
    ''' </summary>
    Public Function LineCircleIntersect(ByVal X0 As Double, ByVal Y0 As Double, ByVal Theta As Double, ByVal Xc As Double, ByVal Yc As Double, ByVal R As Double, ByRef Xi As Double, ByRef Yi As Double) As Boolean
        Dim Px, Py As Double
        Projection_PointToLine(X0, Y0, Theta, Xc, Yc, Px, Py)
        If Math.Sqrt((Px - Xc) ^ 2 + (Py - Yc) ^ 2) > R Then Return False
        Xi = Px : Yi = Py
        Return True
    End Function

    ''' <summary>
    ''' True when the line through P at plan angle Theta meets the segment N1-N2 (ends included);
    ''' with ForwardOnly only the half-line from P towards Theta counts. NI gets the point, its Z
    ''' interpolated along N1-N2.
    ''' </summary>
    Public Function VectorLineSegmentIntersect(ByRef P As MOD_Draw2DPlan.NODE, ByVal Theta As Double, ByRef N1 As MOD_Draw2DPlan.NODE, ByRef N2 As MOD_Draw2DPlan.NODE, ByRef NI As MOD_Draw2DPlan.NODE, ByVal ForwardOnly As Boolean) As Boolean
        Dim t, u As Double
        If Not LineParams(N1.X, N1.Y, N2.X, N2.Y, P.X, P.Y, P.X + Math.Cos(Theta), P.Y + Math.Sin(Theta), t, u) Then Return False
        If Not InUnit(t) Then Return False
        If ForwardOnly AndAlso u < -GEOM_EPS Then Return False
        NI.X = N1.X + t * (N2.X - N1.X)
        NI.Y = N1.Y + t * (N2.Y - N1.Y)
        NI.Z = N1.Z + t * (N2.Z - N1.Z)
        Return True
    End Function

    ''' <summary>
    ''' Points where the half-line from P (X, Y) at angle Theta meets the polyline S, in the order
    ''' its segments are scanned: from the first point, or from the last when FromEnd. Empty when
    ''' none.
    ''' </summary>
    Public Function VectorSurfaceLineIntersect(ByRef P As MOD_Draw2DPlan.NODE, ByVal Theta As Double, ByRef S() As Dpoint, ByVal FromEnd As Boolean) As List(Of MOD_Draw2DPlan.NODE)
        Dim R As New List(Of MOD_Draw2DPlan.NODE)
        If S Is Nothing OrElse S.Length < 2 Then Return R
        Dim n As Integer = S.GetUpperBound(0)
        For k As Integer = 0 To n - 1
            Dim i As Integer = If(FromEnd, n - 1 - k, k)
            Dim t, u As Double
            If Not LineParams(S(i).X, S(i).Y, S(i + 1).X, S(i + 1).Y, P.X, P.Y, P.X + Math.Cos(Theta), P.Y + Math.Sin(Theta), t, u) Then Continue For
            If Not InUnit(t) OrElse u < -GEOM_EPS Then Continue For
            Dim NI As New MOD_Draw2DPlan.NODE
            NI.X = S(i).X + t * (S(i + 1).X - S(i).X)
            NI.Y = S(i).Y + t * (S(i + 1).Y - S(i).Y)
            If R.Count > 0 AndAlso NodesMatchPlan(R(R.Count - 1), NI) Then Continue For
            R.Add(NI)
        Next
        Return R
    End Function

    ''' <summary>
    ''' Where the line through (X0, Y0) at angle Theta crosses the box [Xmin, Xmax] × [Ymin, Ymax]:
    ''' (X1, Y1) the crossing lying furthest back along Theta, (X2, Y2) the one furthest forward.
    ''' Returns True when the line meets the box; Found2 and OKtoDraw are True when it crosses it
    ''' at two distinct points.
    ''' </summary>
    Public Function ArrowBoxIntersect(ByVal X0 As Double, ByVal Y0 As Double, ByVal Theta As Double, ByVal Xmin As Double, ByVal Xmax As Double, ByVal Ymax As Double, ByVal Ymin As Double, ByRef X1 As Double, ByRef Y1 As Double, ByRef Found2 As Boolean, ByRef X2 As Double, ByRef Y2 As Double, ByRef OKtoDraw As Boolean) As Boolean
        Dim XA As Double = Math.Min(Xmin, Xmax), XB As Double = Math.Max(Xmin, Xmax)
        Dim YA As Double = Math.Min(Ymin, Ymax), YB As Double = Math.Max(Ymin, Ymax)
        Dim BX() As Double = {XA, XB, XB, XA, XA}
        Dim BY() As Double = {YA, YA, YB, YB, YA}
        Dim T As New List(Of Double)
        For i As Integer = 0 To 3
            Dim te, u As Double
            If Not LineParams(BX(i), BY(i), BX(i + 1), BY(i + 1), X0, Y0, X0 + Math.Cos(Theta), Y0 + Math.Sin(Theta), te, u) Then Continue For
            If InUnit(te) Then T.Add(u)
        Next
        Found2 = False : OKtoDraw = False
        If T.Count = 0 Then Return False
        Dim tMin As Double = T.Min, tMax As Double = T.Max
        X1 = X0 + tMin * Math.Cos(Theta) : Y1 = Y0 + tMin * Math.Sin(Theta)
        If tMax - tMin > GEOM_EPS Then
            X2 = X0 + tMax * Math.Cos(Theta) : Y2 = Y0 + tMax * Math.Sin(Theta)
            Found2 = True : OKtoDraw = True
        End If
        Return True
    End Function

    ''' <summary>
    ''' True when the segment (X1, Y1)-(X2, Y2) crosses the path (X, Y) at a point other than its
    ''' own two ends (a segment that only touches the path with an end does not count); the first
    ''' crossing along the path goes to (Xi, Yi).
    ''' </summary>
    Public Function Path_Segment_Intersect_Array(ByRef X() As Double, ByRef Y() As Double, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByRef Xi As Double, ByRef Yi As Double) As Boolean
        If X Is Nothing OrElse Y Is Nothing Then Return False
        For i As Integer = 0 To Math.Min(X.GetUpperBound(0), Y.GetUpperBound(0)) - 1
            Dim t, u As Double
            If Not LineParams(X1, Y1, X2, Y2, X(i), Y(i), X(i + 1), Y(i + 1), t, u) Then Continue For
            If t <= 0.000001 OrElse t >= 1.0# - 0.000001 OrElse Not InUnit(u) Then Continue For
            Xi = X1 + t * (X2 - X1)
            Yi = Y1 + t * (Y2 - Y1)
            Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' True when the half-line from (X0, Y0) at angle Theta meets the path (X, Y); the meeting
    ''' point nearest to (X0, Y0) goes to (Xi, Yi).
    ''' </summary>
    Public Function Path_Vector_Intesect(ByRef X() As Double, ByRef Y() As Double, ByRef Xi As Double, ByRef Yi As Double, ByVal Theta As Double, ByVal X0 As Double, ByVal Y0 As Double) As Boolean
        If X Is Nothing OrElse Y Is Nothing Then Return False
        Dim Best As Double = Double.MaxValue
        For i As Integer = 0 To Math.Min(X.GetUpperBound(0), Y.GetUpperBound(0)) - 1
            Dim t, u As Double
            If Not LineParams(X(i), Y(i), X(i + 1), Y(i + 1), X0, Y0, X0 + Math.Cos(Theta), Y0 + Math.Sin(Theta), t, u) Then Continue For
            If Not InUnit(t) OrElse u < -GEOM_EPS OrElse u >= Best Then Continue For
            Best = u
            Xi = X(i) + t * (X(i + 1) - X(i))
            Yi = Y(i) + t * (Y(i + 1) - Y(i))
        Next
        Return Best < Double.MaxValue
    End Function

    ''' <summary>
    ''' Inserts Xv into the ascending X at its place, with Y interpolated there (the end value of Y
    ''' beyond either end); nothing when X already holds Xv.
    ''' </summary>
    Public Sub Path_Insert_Xintersect(ByRef X() As Double, ByRef Y() As Double, ByVal Xv As Double)
        If X Is Nothing Then
            ReDim X(0) : X(0) = Xv
            ReDim Y(0)
            Exit Sub
        End If
        Dim n As Integer = X.GetUpperBound(0)
        Dim i As Integer
        For i = 0 To n
            If X(i) = Xv Then Exit Sub
            If X(i) > Xv Then Exit For
        Next
        Dim Yv As Double
        If Y Is Nothing Then ReDim Y(n)
        If i = 0 Then
            Yv = Y(0)
        ElseIf i > n Then
            Yv = Y(n)
        Else
            Yv = Find_VALinBetweenX(Xv, X(i - 1), Y(i - 1), X(i), Y(i))
        End If
        Array_InsertPoint(X, Xv, i)
        Array_InsertPoint(Y, Yv, i)
    End Sub

    ''' <summary>
    ''' A new path: L with the plan crossings of the segment N1-N2 inserted between the nodes they
    ''' fall between (Z interpolated along L). Crossings that fall on a node of L are not repeated.
    ''' Every crossing is also added to Intersections.
    ''' </summary>
    Public Function Path3D_Segment_Intersect_ListNewPath(ByRef L As List(Of MOD_RC_Slab.Node3D), ByRef N1 As MOD_RC_Slab.Node3D, ByRef N2 As MOD_RC_Slab.Node3D, ByRef Intersections As List(Of MOD_RC_Slab.Node3D)) As List(Of MOD_RC_Slab.Node3D)
        Dim R As New List(Of MOD_RC_Slab.Node3D)
        If L Is Nothing Then Return R
        If Intersections Is Nothing Then Intersections = New List(Of MOD_RC_Slab.Node3D)
        For i As Integer = 0 To L.Count - 1
            R.Add(L(i))
            If i = L.Count - 1 OrElse N1 Is Nothing OrElse N2 Is Nothing Then Continue For
            Dim A As MOD_RC_Slab.Node3D = L(i), B As MOD_RC_Slab.Node3D = L(i + 1)
            Dim t, u As Double
            If Not LineParams(A.X, A.Y, B.X, B.Y, N1.X, N1.Y, N2.X, N2.Y, t, u) Then Continue For
            If Not (InUnit(t) AndAlso InUnit(u)) Then Continue For
            Dim NI As New MOD_RC_Slab.Node3D With {.X = A.X + t * (B.X - A.X), .Y = A.Y + t * (B.Y - A.Y), .Z = A.Z + t * (B.Z - A.Z)}
            Intersections.Add(NI.Clone)
            If Node_DistancePlan(NI, A) <= 0.000001 OrElse Node_DistancePlan(NI, B) <= 0.000001 Then Continue For
            R.Add(NI)
        Next
        Return R
    End Function

    ''' <summary>
    ''' The point of the path L nearest in plan to (X, Y), Z interpolated; Index gets the segment it
    ''' lies on. Nothing for an empty path.
    ''' </summary>
    Public Function ProjectionPointAtPath(ByRef L As List(Of MOD_RC_Slab.Node3D), ByVal X As Double, ByVal Y As Double, ByRef Index As Integer) As MOD_RC_Slab.Node3D
        If L Is Nothing OrElse L.Count = 0 Then Return Nothing
        If L.Count = 1 Then Index = 0 : Return L(0).Clone
        Dim Best As MOD_RC_Slab.Node3D = Nothing
        Dim BestD As Double = Double.MaxValue
        For i As Integer = 0 To L.Count - 2
            Dim A As MOD_RC_Slab.Node3D = L(i), B As MOD_RC_Slab.Node3D = L(i + 1)
            Dim DX As Double = B.X - A.X, DY As Double = B.Y - A.Y
            Dim L2 As Double = DX * DX + DY * DY
            Dim t As Double = 0.0#
            If L2 > 0.0# Then t = Math.Max(0.0#, Math.Min(1.0#, ((X - A.X) * DX + (Y - A.Y) * DY) / L2))
            Dim P As New MOD_RC_Slab.Node3D With {.X = A.X + t * DX, .Y = A.Y + t * DY, .Z = A.Z + t * (B.Z - A.Z)}
            Dim D As Double = (P.X - X) ^ 2 + (P.Y - Y) ^ 2
            If D < BestD Then BestD = D : Best = P : Index = i
        Next
        Return Best
    End Function

    ''' <summary>The path L moved sideways in plan by Offset (positive to the right of its direction); Z kept.</summary>
    Public Function Offset_NodePathXYplane(ByRef L As List(Of MOD_RC_Slab.Node3D), ByVal Offset As Double, ByVal IsOpen As Boolean) As List(Of MOD_RC_Slab.Node3D)
        Dim R As New List(Of MOD_RC_Slab.Node3D)
        If L Is Nothing OrElse L.Count = 0 Then Return R
        Dim X(L.Count - 1), Y(L.Count - 1) As Double
        For i As Integer = 0 To L.Count - 1
            X(i) = L(i).X : Y(i) = L(i).Y
        Next
        Dim XO() As Double = Nothing, YO() As Double = Nothing
        Offset_Path(X, Y, XO, YO, Offset, IsOpen)
        For i As Integer = 0 To L.Count - 1
            R.Add(New MOD_RC_Slab.Node3D With {.Name = L(i).Name, .X = XO(i), .Y = YO(i), .Z = L(i).Z})
        Next
        Return R
    End Function

    ''' <summary>
    ''' (XO, YO) becomes the path (X, Y) moved sideways by Offset, positive to the right of its
    ''' direction. Each vertex goes to the meeting point of its two offset sides; the ends of an
    ''' open path move square to their side. A closed path (IsOpen False) also joins its last
    ''' point to its first. XO, YO may be the same arrays as X, Y.
    ''' </summary>
    Public Sub Offset_Path(ByRef X() As Double, ByRef Y() As Double, ByRef XO() As Double, ByRef YO() As Double, ByVal Offset As Double, ByVal IsOpen As Boolean)
        If X Is Nothing OrElse Y Is Nothing Then XO = Nothing : YO = Nothing : Exit Sub
        Dim n As Integer = Math.Min(X.GetUpperBound(0), Y.GetUpperBound(0))
        Dim RX(n), RY(n) As Double
        ' A closed path stored with its first point repeated at the end is offset as a ring of the
        ' distinct points, and the repeat follows its first point.
        Dim m As Integer = n
        Dim Repeated As Boolean = Not IsOpen AndAlso n > 0 AndAlso X(n) = X(0) AndAlso Y(n) = Y(0)
        If Repeated Then m = n - 1
        For i As Integer = 0 To m
            Dim HasPrev As Boolean = IsOpen = False OrElse i > 0
            Dim HasNext As Boolean = IsOpen = False OrElse i < m
            Dim NX1, NY1, NX2, NY2 As Double
            Dim G1 As Boolean = HasPrev AndAlso SideNormal(X(If(i = 0, m, i - 1)), Y(If(i = 0, m, i - 1)), X(i), Y(i), NX1, NY1)
            Dim G2 As Boolean = HasNext AndAlso SideNormal(X(i), Y(i), X(If(i = m, 0, i + 1)), Y(If(i = m, 0, i + 1)), NX2, NY2)
            If G1 AndAlso G2 Then
                Dim Den As Double = 1.0# + NX1 * NX2 + NY1 * NY2
                If Den > 0.000001 Then
                    RX(i) = X(i) + Offset * (NX1 + NX2) / Den
                    RY(i) = Y(i) + Offset * (NY1 + NY2) / Den
                Else
                    RX(i) = X(i) + Offset * NX1 : RY(i) = Y(i) + Offset * NY1
                End If
            ElseIf G1 Then
                RX(i) = X(i) + Offset * NX1 : RY(i) = Y(i) + Offset * NY1
            ElseIf G2 Then
                RX(i) = X(i) + Offset * NX2 : RY(i) = Y(i) + Offset * NY2
            Else
                RX(i) = X(i) : RY(i) = Y(i)
            End If
        Next
        If Repeated Then RX(n) = RX(0) : RY(n) = RY(0)
        XO = RX
        YO = RY
    End Sub

    ''' <summary>Unit normal pointing to the right of the direction A→B; False for a zero-length side.</summary>
    Private Function SideNormal(ByVal XA As Double, ByVal YA As Double, ByVal XB As Double, ByVal YB As Double, ByRef NX As Double, ByRef NY As Double) As Boolean
        Dim L As Double = Math.Sqrt((XB - XA) ^ 2 + (YB - YA) ^ 2)
        If L = 0.0# Then Return False
        NX = (YB - YA) / L
        NY = -(XB - XA) / L
        Return True
    End Function

    ''' <summary>
    ''' Points along the path (X, Y) at the distances Xoff, Xoff + S, Xoff + 2S ... up to its end,
    ''' measured from its first point (from its last point when FromEnd): XR, YR their coordinates
    ''' and ANG the plan direction (radians from +X) of the path there, in the direction walked.
    ''' False when no point fits.
    ''' </summary>
    Public Function Find_PathIntervalPoints(ByRef X() As Double, ByRef Y() As Double, ByVal Xoff As Double, ByVal S As Double, ByRef XR() As Double, ByRef YR() As Double, ByRef ANG() As Double, ByVal FromEnd As Boolean) As Boolean
        XR = Nothing : YR = Nothing : ANG = Nothing
        If X Is Nothing OrElse Y Is Nothing Then Return False
        Dim n As Integer = Math.Min(X.GetUpperBound(0), Y.GetUpperBound(0))
        If n < 1 Then Return False
        Dim PX(n), PY(n) As Double
        For i As Integer = 0 To n
            Dim k As Integer = If(FromEnd, n - i, i)
            PX(i) = X(k) : PY(i) = Y(k)
        Next
        Dim LX As New List(Of Double), LY As New List(Of Double), LA As New List(Of Double)
        Dim Start As Double = 0.0#
        Dim Station As Double = Xoff
        For i As Integer = 0 To n - 1
            Dim Ls As Double = Math.Sqrt((PX(i + 1) - PX(i)) ^ 2 + (PY(i + 1) - PY(i)) ^ 2)
            If Ls = 0.0# Then Continue For
            Dim A As Double = FindAnglefromX(PX(i + 1), PY(i + 1), PX(i), PY(i))
            While Station >= Start - GEOM_EPS AndAlso Station <= Start + Ls + GEOM_EPS
                Dim t As Double = Math.Max(0.0#, Math.Min(1.0#, (Station - Start) / Ls))
                LX.Add(PX(i) + t * (PX(i + 1) - PX(i)))
                LY.Add(PY(i) + t * (PY(i + 1) - PY(i)))
                LA.Add(A)
                If S <= 0.0# Then Exit For
                Station += S
            End While
            If S <= 0.0# AndAlso LX.Count > 0 Then Exit For
            Start += Ls
        Next
        If LX.Count = 0 Then Return False
        XR = LX.ToArray : YR = LY.ToArray : ANG = LA.ToArray
        Return True
    End Function

    ''' <summary>
    ''' Yv becomes the Y of the path (X, Y) at Xv and Index the segment holding Xv; both are left
    ''' unchanged when Xv lies outside the path.
    ''' </summary>
    Public Sub Find_Path_surfaceY_at_x(ByRef X() As Double, ByRef Y() As Double, ByVal Xv As Double, ByRef Yv As Double, ByRef Index As Integer)
        Dim i As Integer = 0
        If Find_VALatX(X, Y, Xv, Yv, i) Then Index = i
    End Sub

    ''' <summary>
    ''' From (X0, Y0) along the line of slope M (dy/dx), the nearest crossing with the ground path
    ''' (GX, GY) that lies below the point (above it when Downward is False) goes to (Xi, Yi).
    ''' Crossings gets the number of such crossings and SegIndex the ground segment of the one
    ''' taken. False (outputs unchanged) when there is none.
    ''' </summary>
    Public Function Find_Line_SurfaceIntersectionFromPoint(ByVal X0 As Double, ByVal Y0 As Double, ByVal M As Double, ByRef Xi As Double, ByRef Yi As Double, ByRef GX() As Double, ByRef GY() As Double, ByVal Downward As Boolean, ByRef Crossings As Integer, ByRef SegIndex As Integer) As Boolean
        If GX Is Nothing OrElse GY Is Nothing Then Return False
        Dim Best As Double = Double.MaxValue, Count As Integer = 0
        Dim BX, BY As Double, BI As Integer
        For i As Integer = 0 To Math.Min(GX.GetUpperBound(0), GY.GetUpperBound(0)) - 1
            Dim t, u As Double
            If Not LineParams(GX(i), GY(i), GX(i + 1), GY(i + 1), X0, Y0, X0 + 1.0#, Y0 + M, t, u) Then Continue For
            If Not InUnit(t) Then Continue For
            Dim cx As Double = GX(i) + t * (GX(i + 1) - GX(i)), cy As Double = GY(i) + t * (GY(i + 1) - GY(i))
            If Downward AndAlso cy >= Y0 Then Continue For
            If Not Downward AndAlso cy <= Y0 Then Continue For
            Count += 1
            Dim D As Double = (cx - X0) ^ 2 + (cy - Y0) ^ 2
            If D < Best Then Best = D : BX = cx : BY = cy : BI = i
        Next
        If Count = 0 Then Return False
        Xi = BX : Yi = BY : SegIndex = BI : Crossings = Count
        Return True
    End Function

    ''' <summary>
    ''' True when every point (X(i), Y(i)) lies on the straight line through (X1, Y1) and (X2, Y2),
    ''' comparing after rounding to Decimals digits.
    ''' </summary>
    Public Function PointsBelongToLine(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByRef X() As Double, ByRef Y() As Double, ByVal Decimals As Integer) As Boolean
        If X Is Nothing OrElse Y Is Nothing Then Return True
        For i As Integer = 0 To Math.Min(X.GetUpperBound(0), Y.GetUpperBound(0))
            If X1 = X2 Then
                If Math.Round(X(i), Decimals) <> Math.Round(X1, Decimals) Then Return False
            ElseIf Math.Round(Find_VALinBetweenX(X(i), X1, Y1, X2, Y2), Decimals) <> Math.Round(Y(i), Decimals) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>Moves every point of the surface S by DY vertically.</summary>
    Public Sub MoveSurfaceEL(ByRef S() As Dpoint, ByVal DY As Double)
        If S Is Nothing Then Exit Sub
        For i As Integer = 0 To S.GetUpperBound(0)
            S(i).Y += DY
        Next
    End Sub

    ''' <summary>Removes each point equal to the one before it.</summary>
    Public Sub PointListRemoveSequentialDuplicates(ByRef L As List(Of Dpoint))
        If L Is Nothing Then Exit Sub
        For i As Integer = L.Count - 1 To 1 Step -1
            If Math.Abs(L(i).X - L(i - 1).X) <= GEOM_EPS AndAlso Math.Abs(L(i).Y - L(i - 1).Y) <= GEOM_EPS Then L.RemoveAt(i)
        Next
    End Sub

    ''' <summary>True when a segment of the trial surface S crosses the ground path (GX, GZ) away from its own ends.</summary>
    Public Function SlidingSurfaceIntersectedByGround(ByRef S As SurfaceLine, ByRef GX() As Double, ByRef GZ() As Double) As Boolean
        If S Is Nothing OrElse S.PT Is Nothing Then Return False
        Dim Xi, Yi As Double
        For i As Integer = 0 To S.PT.GetUpperBound(0) - 1
            If Path_Segment_Intersect_Array(GX, GZ, S.PT(i).X, S.PT(i).Y, S.PT(i + 1).X, S.PT(i + 1).Y, Xi, Yi) Then Return True
        Next
        Return False
    End Function

    ''' <summary>P becomes the screen points of (X, Y): Xo + (x - Xmin)·ScaleX, Yo + (Ymax - y)·ScaleY.</summary>
    Public Sub GenPointsF(ByRef P() As PointF, ByRef X() As Double, ByRef Y() As Double, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting)
        If X Is Nothing OrElse Y Is Nothing Then Exit Sub
        Dim n As Integer = Math.Min(X.GetUpperBound(0), Y.GetUpperBound(0))
        If P Is Nothing OrElse P.GetUpperBound(0) < n Then ReDim Preserve P(n)
        For i As Integer = 0 To n
            P(i) = New PointF(CSng(Xo + (X(i) - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - Y(i)) * MyG.ScaleY))
        Next
    End Sub
#End Region

#Region "Interpolation"
    ''' <summary>
    ''' Yv becomes the value of the table (X, Y) at Xv, interpolated on the segment holding Xv (X
    ''' ascending or descending). The search starts at segment Index and, failing that, at 0;
    ''' Index gets the segment found. False (Yv unchanged) when Xv lies outside the table.
    ''' </summary>
    Public Function Find_VALatX(ByRef X() As Double, ByRef Y() As Double, ByVal Xv As Double, ByRef Yv As Double, ByRef Index As Integer) As Boolean
        If X Is Nothing OrElse Y Is Nothing Then Return False
        Dim n As Integer = Math.Min(X.GetUpperBound(0), Y.GetUpperBound(0))
        If n < 0 Then Return False
        If n = 0 Then
            If X(0) <> Xv Then Return False
            Yv = Y(0) : Index = 0 : Return True
        End If
        Dim First As Integer = Math.Max(0, Math.Min(Index, n - 1))
        For Pass As Integer = 0 To 1
            Dim i0 As Integer = If(Pass = 0, First, 0)
            Dim i1 As Integer = If(Pass = 0, n - 1, First - 1)
            For i As Integer = i0 To i1
                If Xv >= Math.Min(X(i), X(i + 1)) AndAlso Xv <= Math.Max(X(i), X(i + 1)) Then
                    Yv = Find_VALinBetweenX(Xv, X(i), Y(i), X(i + 1), Y(i + 1))
                    Index = i
                    Return True
                End If
            Next
        Next
        Return False
    End Function

    ''' <summary>Y at Xv on the straight line through (X1, Y1) and (X2, Y2); Y1 when X1 = X2.</summary>
    Public Function Find_VALinBetweenX(ByVal Xv As Double, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double) As Double
        If X2 = X1 Then Return Y1
        Return Y1 + (Xv - X1) * (Y2 - Y1) / (X2 - X1)
    End Function
    Public Function Find_VALinBetweenX(ByVal Xv As Double, ByRef P1 As Dpoint, ByRef P2 As Dpoint) As Double
        Return Find_VALinBetweenX(Xv, P1.X, P1.Y, P2.X, P2.Y)
    End Function
    ''' <summary>X at which the straight line through P1 and P2 has the value Yv; P1.X when the line is level.</summary>
    Public Function Find_xVALinBetweenY(ByVal Yv As Double, ByRef P1 As Dpoint, ByRef P2 As Dpoint) As Double
        Return Find_VALinBetweenX(Yv, P1.Y, P1.X, P2.Y, P2.X)
    End Function

    ''' <summary>
    ''' Distance from the first end to the centroid of a trapezoid of length L whose heights are
    ''' q1 at the first end and q2 at the second: L·(q1 + 2·q2) / (3·(q1 + q2)); L/2 when
    ''' q1 + q2 = 0.
    ''' </summary>
    Public Function TrapezoidRight_Center(ByVal L As Double, ByVal q1 As Double, ByVal q2 As Double) As Double
        If q1 + q2 = 0.0# Then Return 0.5 * L
        Return L * (q1 + 2.0# * q2) / (3.0# * (q1 + q2))
    End Function

    ''' <summary>
    ''' Yc becomes the point along the line from (X1, Y1) to (X2, Y2) (its Y) through which the
    ''' resultant of a pressure varying linearly from q1 at the first end to q2 at the second acts.
    ''' Factor scales both pressures alike and so does not move the point.
    ''' </summary>
    Public Sub Find_Centroid_TrapezoidVals(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal q1 As Double, ByVal Y2 As Double, ByVal q2 As Double, ByVal Factor As Double, ByRef Yc As Double)
        Yc = Y1 + (Y2 - Y1) * TrapezoidRight_Center(1.0#, q1, q2)
    End Sub

    ''' <summary>
    ''' Ratio of the wedge areas behind a vertical wall when the sliding plane rises at FR + Alpha
    ''' instead of FR from the horizontal (Alpha the ground slope): tan(FR) / tan(FR + Alpha).
    ''' 0 when FR + Alpha reaches 90°; 1 when it is not above 0.
    ''' </summary>
    Public Function TriangleAreaRatioWithBhorizontal(ByVal FR As Double, ByVal Alpha As Double) As Double
        Dim B As Double = FR + Alpha
        If B >= Math.PI / 2.0# Then Return 0.0#
        If B <= 0.0# Then Return 1.0#
        Return Math.Tan(FR) / Math.Tan(B)
    End Function
#End Region

#Region "Regions and closed paths"
    ''' <summary>True when (X, Y) lies inside the closed polygon (crossing-number rule).</summary>
    Private Function PointInRing(ByRef PX() As Double, ByRef PY() As Double, ByVal X As Double, ByVal Y As Double) As Boolean
        If PX Is Nothing OrElse PX.Length < 3 Then Return False
        Dim Inside As Boolean = False
        Dim n As Integer = PX.Length
        Dim j As Integer = n - 1
        For i As Integer = 0 To n - 1
            If (PY(i) > Y) <> (PY(j) > Y) Then
                Dim xc As Double = PX(i) + (Y - PY(i)) * (PX(j) - PX(i)) / (PY(j) - PY(i))
                If X < xc Then Inside = Not Inside
            End If
            j = i
        Next
        Return Inside
    End Function
    Public Function PointInPolygon(ByRef L As List(Of MOD_Draw2DPlan.NODE), ByVal X As Double, ByVal Y As Double) As Boolean
        If L Is Nothing Then Return False
        Return PointInRing(L.Select(Function(p) p.X).ToArray, L.Select(Function(p) p.Y).ToArray, X, Y)
    End Function
    Public Function PointInPolygon(ByRef L As List(Of MOD_RC_Slab.Node3D), ByVal X As Double, ByVal Y As Double) As Boolean
        If L Is Nothing Then Return False
        Return PointInRing(L.Select(Function(p) p.X).ToArray, L.Select(Function(p) p.Y).ToArray, X, Y)
    End Function
    Public Function PointInPolygon(ByRef L As List(Of Dpoint), ByVal X As Double, ByVal Y As Double) As Boolean
        If L Is Nothing Then Return False
        Return PointInRing(L.Select(Function(p) p.X).ToArray, L.Select(Function(p) p.Y).ToArray, X, Y)
    End Function

    ''' <summary>
    ''' Area of the polygon (X, Y), closed from its last point back to its first: positive when its
    ''' points run counter-clockwise, negative otherwise; the size only when Absolute.
    ''' </summary>
    Public Function Region_Area(ByRef X() As Double, ByRef Y() As Double, Optional ByVal Absolute As Boolean = False) As Double
        If X Is Nothing OrElse Y Is Nothing Then Return 0.0#
        Dim n As Integer = Math.Min(X.GetUpperBound(0), Y.GetUpperBound(0))
        Dim A As Double = 0.0#
        For i As Integer = 0 To n
            Dim j As Integer = If(i = n, 0, i + 1)
            A += X(i) * Y(j) - X(j) * Y(i)
        Next
        A *= 0.5
        If Absolute Then Return Math.Abs(A)
        Return A
    End Function

    ''' <summary>A becomes the signed area of the polygon (as Region_Area) and (Xc, Yc) its centroid; (Xc, Yc) unchanged for a zero area.</summary>
    Public Sub Region_Area_Centroid(ByRef X() As Double, ByRef Y() As Double, ByRef A As Double, ByRef Xc As Double, ByRef Yc As Double)
        A = Region_Area(X, Y)
        If A = 0.0# Then Exit Sub
        Dim n As Integer = Math.Min(X.GetUpperBound(0), Y.GetUpperBound(0))
        Dim Sx As Double = 0.0#, Sy As Double = 0.0#
        For i As Integer = 0 To n
            Dim j As Integer = If(i = n, 0, i + 1)
            Dim c As Double = X(i) * Y(j) - X(j) * Y(i)
            Sx += (X(i) + X(j)) * c
            Sy += (Y(i) + Y(j)) * c
        Next
        Xc = Sx / (6.0# * A)
        Yc = Sy / (6.0# * A)
    End Sub

    ''' <summary>
    ''' Length of the sides of the path (X, Y): side i runs from point i to i + 1, and with Closed
    ''' side n runs from the last point back to the first. With UseSide only the sides marked True
    ''' are counted.
    ''' </summary>
    Public Function Region_Perimeter(ByRef X() As Double, ByRef Y() As Double, ByVal Closed As Boolean, Optional ByRef UseSide() As Boolean = Nothing) As Double
        If X Is Nothing OrElse Y Is Nothing Then Return 0.0#
        Dim n As Integer = Math.Min(X.GetUpperBound(0), Y.GetUpperBound(0))
        Dim P As Double = 0.0#
        Dim Last As Integer = If(Closed, n, n - 1)
        For i As Integer = 0 To Last
            If UseSide IsNot Nothing AndAlso i <= UseSide.GetUpperBound(0) AndAlso Not UseSide(i) Then Continue For
            Dim j As Integer = If(i = n, 0, i + 1)
            P += Math.Sqrt((X(j) - X(i)) ^ 2 + (Y(j) - Y(i)) ^ 2)
        Next
        Return P
    End Function
    ''' <summary>Length of the path through the nodes (in space), closed back to the first node when Closed.</summary>
    Public Function Region_Perimeter(ByRef L As List(Of MOD_Draw2DPlan.NODE), ByVal Closed As Boolean) As Double
        If L Is Nothing OrElse L.Count < 2 Then Return 0.0#
        Dim P As Double = 0.0#
        For i As Integer = 0 To L.Count - 2
            P += Node_Distance(L(i), L(i + 1))
        Next
        If Closed Then P += Node_Distance(L(L.Count - 1), L(0))
        Return P
    End Function
    Public Function Region_Perimeter(ByRef L As List(Of MOD_RC_Slab.Node3D), ByVal Closed As Boolean) As Double
        If L Is Nothing OrElse L.Count < 2 Then Return 0.0#
        Dim P As Double = 0.0#
        For i As Integer = 0 To L.Count - 2
            P += Node_Distance(L(i), L(i + 1))
        Next
        If Closed Then P += Node_Distance(L(L.Count - 1), L(0))
        Return P
    End Function
    Public Function Region_Perimeter(ByRef L As List(Of Dpoint), ByVal Closed As Boolean) As Double
        If L Is Nothing Then Return 0.0#
        Return Region_Perimeter(L.Select(Function(p) p.X).ToArray, L.Select(Function(p) p.Y).ToArray, Closed)
    End Function

    ''' <summary>Signed area between the segment (X1, Y1)-(X2, Y2) and the X axis (trapezoid rule).</summary>
    Public Function AreaUnderLineSegment(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double) As Double
        Return 0.5 * (X2 - X1) * (Y1 + Y2)
    End Function

    ''' <summary>
    ''' The Y values at which the vertical line at Xv crosses the closed path (X, Y) (its last point
    ''' joined back to its first), in descending order. With IncludeVertices every side whose X range
    ''' holds Xv counts, ends included, so a crossing at a vertex appears once for each of its two
    ''' sides and a side lying on the line gives both its ends; without it each side counts from its
    ''' start up to but not including its end and sides on the line are skipped, so the crossings
    ''' pair up as entry and exit. With RemoveDuplicates equal values are kept once. Passing the
    ''' arrays swapped gives the X values at which the level Xv crosses the path. YatX becomes
    ''' Nothing and False is returned when there is no crossing.
    ''' </summary>
    Public Function Inter_ClosedPath_MultiYatX(ByRef X() As Double, ByRef Y() As Double, ByRef YatX() As Double, ByVal Xv As Double, ByVal IncludeVertices As Boolean, Optional ByVal RemoveDuplicates As Boolean = False) As Boolean
        YatX = Nothing
        If X Is Nothing OrElse Y Is Nothing Then Return False
        Dim n As Integer = Math.Min(X.GetUpperBound(0), Y.GetUpperBound(0))
        If n < 1 Then Return False
        Dim R As New List(Of Double)
        For i As Integer = 0 To n
            Dim j As Integer = If(i = n, 0, i + 1)
            If i = n AndAlso X(n) = X(0) AndAlso Y(n) = Y(0) Then Exit For
            Dim xa As Double = X(i), xb As Double = X(j)
            If IncludeVertices Then
                If xa = xb Then
                    If xa = Xv Then R.Add(Y(i)) : R.Add(Y(j))
                ElseIf Xv >= Math.Min(xa, xb) AndAlso Xv <= Math.Max(xa, xb) Then
                    R.Add(Find_VALinBetweenX(Xv, xa, Y(i), xb, Y(j)))
                End If
            Else
                If (xa <= Xv AndAlso Xv < xb) OrElse (xb < Xv AndAlso Xv <= xa) Then
                    R.Add(Find_VALinBetweenX(Xv, xa, Y(i), xb, Y(j)))
                End If
            End If
        Next
        If R.Count = 0 Then Return False
        R.Sort()
        R.Reverse()
        If RemoveDuplicates Then R = R.Distinct.ToList
        YatX = R.ToArray
        Return True
    End Function
    ''' <summary>As above for a closed path of points (IncludeVertices False).</summary>
    Public Function Inter_ClosedPath_MultiYatX(ByRef L As List(Of Dpoint), ByRef YatX() As Double, ByVal Xv As Double) As Boolean
        If L Is Nothing Then YatX = Nothing : Return False
        Return Inter_ClosedPath_MultiYatX(L.Select(Function(p) p.X).ToArray, L.Select(Function(p) p.Y).ToArray, YatX, Xv, False)
    End Function

    ''' <summary>Ytop and Ybot become the highest and lowest Y of the closed path at Xv; False when the vertical misses it.</summary>
    Public Function Inter_ClosedPath_X(ByRef X() As Double, ByRef Y() As Double, ByRef Ytop As Double, ByRef Ybot As Double, ByVal Xv As Double) As Boolean
        Dim V() As Double = Nothing
        If Not Inter_ClosedPath_MultiYatX(X, Y, V, Xv, True) Then Return False
        Ytop = V(0)
        Ybot = V(V.GetUpperBound(0))
        Return True
    End Function

    ''' <summary>Xleft and Xright become the smallest and largest X of the closed path at level Yv; False when the level misses it.</summary>
    Public Function Inter_ClosedPath_Y(ByRef X() As Double, ByRef Y() As Double, ByRef Xleft As Double, ByRef Xright As Double, ByVal Yv As Double) As Boolean
        Dim V() As Double = Nothing
        If Not Inter_ClosedPath_MultiYatX(Y, X, V, Yv, True) Then Return False
        Xleft = V(V.GetUpperBound(0))
        Xright = V(0)
        Return True
    End Function

    ''' <summary>Position code of a point at a re-entrant (inward) corner, following the edge and corner codes 1 to 8 of Detect_RT_Wall_POS.</summary>
    Public Const POS_REENTRANT_CORNER As Integer = 9

    ''' <summary>
    ''' POS_REENTRANT_CORNER when (Xv, Yv) is a vertex of the closed path at which the outline turns
    ''' inward (a re-entrant corner), else 0.
    ''' </summary>
    Public Function Inter_ClosePath_ReEntrant(ByRef X() As Double, ByRef Y() As Double, ByVal Xv As Double, ByVal Yv As Double) As Integer
        If X Is Nothing OrElse Y Is Nothing Then Return 0
        Dim n As Integer = Math.Min(X.GetUpperBound(0), Y.GetUpperBound(0))
        If n > 0 AndAlso X(n) = X(0) AndAlso Y(n) = Y(0) Then n -= 1
        If n < 2 Then Return 0
        Dim Orientation As Double = Math.Sign(Region_Area(X.Take(n + 1).ToArray, Y.Take(n + 1).ToArray))
        If Orientation = 0 Then Return 0
        For i As Integer = 0 To n
            If X(i) <> Xv OrElse Y(i) <> Yv Then Continue For
            Dim p As Integer = If(i = 0, n, i - 1), q As Integer = If(i = n, 0, i + 1)
            Dim Turn As Double = (X(i) - X(p)) * (Y(q) - Y(i)) - (Y(i) - Y(p)) * (X(q) - X(i))
            If Turn * Orientation < 0.0# Then Return POS_REENTRANT_CORNER
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Radius R and centre (Xc, Yc) of the circle through the three points; R = 0 (centre
    ''' unchanged) when they lie on a line.
    ''' </summary>
    Public Sub Circle_FindRadiusAndCenterFrom3Points(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal X3 As Double, ByVal Y3 As Double, ByRef R As Double, ByRef Xc As Double, ByRef Yc As Double)
        Dim D As Double = 2.0# * (X1 * (Y2 - Y3) + X2 * (Y3 - Y1) + X3 * (Y1 - Y2))
        If D = 0.0# Then R = 0.0# : Exit Sub
        Dim S1 As Double = X1 * X1 + Y1 * Y1, S2 As Double = X2 * X2 + Y2 * Y2, S3 As Double = X3 * X3 + Y3 * Y3
        Xc = (S1 * (Y2 - Y3) + S2 * (Y3 - Y1) + S3 * (Y1 - Y2)) / D
        Yc = (S1 * (X3 - X2) + S2 * (X1 - X3) + S3 * (X2 - X1)) / D
        R = Math.Sqrt((X1 - Xc) ^ 2 + (Y1 - Yc) ^ 2)
    End Sub

    ''' <summary>Area common to two circles of diameters D1 and D2 whose centres are D apart.</summary>
    Public Function Area_InteresectionCircles(ByVal D1 As Double, ByVal D2 As Double, ByVal D As Double) As Double
        Dim r1 As Double = 0.5 * D1, r2 As Double = 0.5 * D2
        D = Math.Abs(D)
        If D >= r1 + r2 Then Return 0.0#
        If D <= Math.Abs(r1 - r2) Then Return Math.PI * Math.Min(r1, r2) ^ 2
        Dim a1 As Double = Math.Acos(Math.Max(-1.0#, Math.Min(1.0#, (D * D + r1 * r1 - r2 * r2) / (2.0# * D * r1))))
        Dim a2 As Double = Math.Acos(Math.Max(-1.0#, Math.Min(1.0#, (D * D + r2 * r2 - r1 * r1) / (2.0# * D * r2))))
        Return r1 * r1 * (a1 - Math.Sin(2.0# * a1) / 2.0#) + r2 * r2 * (a2 - Math.Sin(2.0# * a2) / 2.0#)
    End Function

    ''' <summary>X0 becomes the A-weighted mean of X (the centroid of a group of areas A at X); False when the areas add up to 0.</summary>
    Public Function AverageXA(ByRef A() As Double, ByRef X() As Double, ByRef X0 As Double) As Boolean
        If A Is Nothing OrElse X Is Nothing Then Return False
        Dim SA As Double = 0.0#, SAX As Double = 0.0#
        For i As Integer = 0 To Math.Min(A.GetUpperBound(0), X.GetUpperBound(0))
            SA += A(i)
            SAX += A(i) * X(i)
        Next
        If SA = 0.0# Then Return False
        X0 = SAX / SA
        Return True
    End Function

    ''' <summary>Second moment of the areas A at X about X0: Σ A·(X - X0)².</summary>
    Public Function MomentInertia_Agroup(ByRef A() As Double, ByRef X() As Double, ByVal X0 As Double) As Double
        If A Is Nothing OrElse X Is Nothing Then Return 0.0#
        Dim S As Double = 0.0#
        For i As Integer = 0 To Math.Min(A.GetUpperBound(0), X.GetUpperBound(0))
            S += A(i) * (X(i) - X0) ^ 2
        Next
        Return S
    End Function
#End Region

#Region "Sections and loads"
    ''' <summary>Area of a pipe of outside diameter D and wall thickness t, rounded to Decimals.</summary>
    Public Function PipeA(ByVal D As Double, ByVal t As Double, ByVal Decimals As Integer) As Double
        Return Math.Round(Math.PI / 4.0# * (D ^ 2 - (D - 2.0# * t) ^ 2), Decimals)
    End Function
    ''' <summary>Moment of inertia of the pipe, rounded to Decimals.</summary>
    Public Function PipeI(ByVal D As Double, ByVal t As Double, ByVal Decimals As Integer) As Double
        Return Math.Round(Math.PI / 64.0# * (D ^ 4 - (D - 2.0# * t) ^ 4), Decimals)
    End Function
    ''' <summary>Elastic section modulus I / (D/2) of the pipe, rounded to Decimals.</summary>
    Public Function PipeSxx(ByVal D As Double, ByVal t As Double, ByVal Decimals As Integer) As Double
        If D = 0.0# Then Return 0.0#
        Return Math.Round(Math.PI / 32.0# * (D ^ 4 - (D - 2.0# * t) ^ 4) / D, Decimals)
    End Function
    ''' <summary>Plastic section modulus (D³ - (D - 2t)³) / 6 of the pipe, rounded to Decimals.</summary>
    Public Function PipeZ(ByVal D As Double, ByVal t As Double, ByVal Decimals As Integer) As Double
        Return Math.Round((D ^ 3 - (D - 2.0# * t) ^ 3) / 6.0#, Decimals)
    End Function

    ''' <summary>
    ''' Vertical stress (Boussinesq, elastic half-space) at the point (X, Y) of elevation Z under a
    ''' point load P acting at (X0, Y0) at elevation Z0: 3·P·z³ / (2·π·R⁵), z = Z0 - Z. 0 at or
    ''' above the load level. v (Poisson's ratio) and Theta do not enter the vertical stress.
    ''' </summary>
    Public Function Point_Load_Boussinesq_Sz_3D(ByVal P As Double, ByVal X0 As Double, ByVal Y0 As Double, ByVal Z0 As Double, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal v As Double, ByVal Theta As Double) As Double
        Dim zz As Double = Z0 - Z
        If zz <= 0.0# Then Return 0.0#
        Dim R As Double = Math.Sqrt((X - X0) ^ 2 + (Y - Y0) ^ 2 + zz ^ 2)
        Return 3.0# * P * zz ^ 3 / (2.0# * Math.PI * R ^ 5)
    End Function

    ''' <summary>
    ''' Horizontal normal stress (Boussinesq) in the direction at plan angle Theta (radians from
    ''' +X) at (X, Y, Z) under a point load P at (X0, Y0, Z0), Poisson's ratio v:
    ''' P/(2π)·[3·x²·z/R⁵ - (1 - 2v)·((x² - y²)/(R·r²·(R + z)) + y²·z/(R³·r²))], with x along
    ''' Theta, y across it, r the plan distance and z = Z0 - Z. 0 at or above the load level.
    ''' </summary>
    Public Function Point_Load_Boussinesq_Sx_3D(ByVal P As Double, ByVal X0 As Double, ByVal Y0 As Double, ByVal Z0 As Double, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal v As Double, ByVal Theta As Double) As Double
        Dim zz As Double = Z0 - Z
        If zz <= 0.0# Then Return 0.0#
        Dim DX As Double = X - X0, DY As Double = Y - Y0
        Dim xl As Double = DX * Math.Cos(Theta) + DY * Math.Sin(Theta)
        Dim yl As Double = -DX * Math.Sin(Theta) + DY * Math.Cos(Theta)
        Dim r2 As Double = xl * xl + yl * yl
        Dim R As Double = Math.Sqrt(r2 + zz * zz)
        Dim S As Double = 3.0# * xl * xl * zz / R ^ 5
        If r2 > 0.0# Then S -= (1.0# - 2.0# * v) * ((xl * xl - yl * yl) / (R * r2 * (R + zz)) + yl * yl * zz / (R ^ 3 * r2))
        Return P / (2.0# * Math.PI) * S
    End Function
#End Region

End Module
