Partial Module MOD_WallPerimeters

    Partial Public Class WallPerimeter

        ''' <summary>Converts the segments' cut lengths L1, L2 by the length factor U.L (rounded to U.rL places with DoRound), as Strut3DD.Modify_Units does for its lengths.</summary>
        Public Sub Modify_Units(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            If SEGS Is Nothing Then Exit Sub
            For Each S As WallSegment In SEGS
                S.L1 *= U.L
                S.L2 *= U.L
                If DoRound Then
                    S.L1 = Math.Round(S.L1, U.rL)
                    S.L2 = Math.Round(S.L2, U.rL)
                End If
            Next
        End Sub

    End Class

End Module
