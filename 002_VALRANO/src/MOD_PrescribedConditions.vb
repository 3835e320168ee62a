Module MOD_PrescribedConditions

    ''' <summary>
    ''' A prescribed condition on a wall of the design section: the wall it acts on (WallIndex), its
    ''' point (X, Z) in the section and the stages it is active in.
    ''' </summary>
    Public Class PrescribedLoad
        Public WallIndex As Integer
        Public X As Double
        Public Z As Double
        Public IsActive() As Boolean = New Boolean(-1) {}

        ''' <summary>
        ''' True when (X, Z) of the section lies within 1 % of the drawing extent (Left..Right,
        ''' Bottom..Top of MyInfo) of the load's point.
        ''' </summary>
        Public Function Detect_Prescribed(ByVal Xp As Double, ByVal Zp As Double, ByRef MyInfo As MODprojectInfo.ProjectInformation) As Boolean
            Dim Ext As Double = Math.Max(Math.Abs(MyInfo.Right - MyInfo.Left), Math.Abs(MyInfo.Top - MyInfo.Bottom))
            Dim Tol As Double = If(Ext > 0, 0.01 * Ext, 0.5)
            Return Math.Abs(Xp - X) <= Tol AndAlso Math.Abs(Zp - Z) <= Tol
        End Function
    End Class

End Module
