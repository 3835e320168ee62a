''' <summary>
''' Node3D: a point in project coordinates (X, Y in plan, Z elevation) used by slabs, frames,
''' steel connections, paths and utilities. A class, so list items can be edited in place.
''' </summary>
Partial Module MOD_RC_Slab
    Public Class Node3D
        Public Name As String
        Public X As Double
        Public Y As Double
        Public Z As Double

        Public Function Clone() As Node3D
            Return New Node3D With {.Name = Name, .X = X, .Y = Y, .Z = Z}
        End Function

        ''' <summary>True when X and Y match N's after rounding both to Decimals digits.</summary>
        Public Function NodeMatchesToPlan(ByRef N As Node3D, ByVal Decimals As Integer) As Boolean
            If N Is Nothing Then Return False
            Return Math.Round(X, Decimals) = Math.Round(N.X, Decimals) AndAlso Math.Round(Y, Decimals) = Math.Round(N.Y, Decimals)
        End Function

        Public Function ToSimpleNode() As MOD_Draw2DPlan.NODE
            Dim N As New MOD_Draw2DPlan.NODE
            N.Name = Name
            N.X = X
            N.Y = Y
            N.Z = Z
            Return N
        End Function

        Public Shared Function FromNode(ByRef N As MOD_Draw2DPlan.NODE) As Node3D
            Return New Node3D With {.Name = N.Name, .X = N.X, .Y = N.Y, .Z = N.Z}
        End Function

        ''' <summary>Coordinates are lengths: all three are converted.</summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            X *= U.L
            Y *= U.L
            Z *= U.L
            If DoRound Then
                X = Math.Round(X, U.rL)
                Y = Math.Round(Y, U.rL)
                Z = Math.Round(Z, U.rL)
            End If
        End Sub

        Public Shared Function NodeMiddle(ByRef N1 As Node3D, ByRef N2 As Node3D) As Node3D
            Return New Node3D With {.X = 0.5 * (N1.X + N2.X), .Y = 0.5 * (N1.Y + N2.Y), .Z = 0.5 * (N1.Z + N2.Z)}
        End Function

        Public Shared Function CloneList(ByRef L As List(Of Node3D)) As List(Of Node3D)
            Dim R As New List(Of Node3D)
            If L Is Nothing Then Return R
            For Each N As Node3D In L
                If N Is Nothing Then R.Add(Nothing) Else R.Add(N.Clone)
            Next
            Return R
        End Function

        ''' <summary>Moves every node of L by (DX, DY, DZ).</summary>
        Public Shared Sub MoveList(ByRef L As List(Of Node3D), ByVal DX As Double, ByVal DY As Double, ByVal DZ As Double)
            If L Is Nothing Then Exit Sub
            For Each N As Node3D In L
                N.X += DX
                N.Y += DY
                N.Z += DZ
            Next
        End Sub

        ''' <summary>Sets the elevation of every node of L to Z.</summary>
        Public Shared Sub SetZ(ByRef L As List(Of Node3D), ByVal Z As Double)
            If L Is Nothing Then Exit Sub
            For Each N As Node3D In L
                N.Z = Z
            Next
        End Sub
    End Class
End Module
