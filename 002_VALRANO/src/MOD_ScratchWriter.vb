Module MOD_ScratchWriter

    ''' <summary>
    ''' The calculation's running log. WriteMsg appends a line (with a stage, the line is marked with
    ''' the stage's name); StartFile opens the log file of a design section in the temporary folder and
    ''' CloseFile closes it. Lines written while no file is open are kept in Text only.
    ''' </summary>
    Public Class ScratchWriter
        Public Text As New System.Text.StringBuilder
        Public FileName As String = ""
        Private MyFile As IO.StreamWriter

        Public Sub StartFile(ByVal DSindex As Integer)
            CloseFile()
            FileName = IO.Path.Combine(IO.Path.GetTempPath(), MyProgName & "_DS" & CStr(DSindex) & "_scratch.txt")
            MyFile = New IO.StreamWriter(FileName, False)
            WriteMsg(MyProgName & " calculation log, design section " & CStr(DSindex) & ", " & Now.ToString)
        End Sub

        Public Sub CloseFile()
            If MyFile IsNot Nothing Then
                MyFile.Close()
                MyFile = Nothing
            End If
        End Sub

        Public Sub WriteMsg(ByVal Msg As String, Optional ByVal iStage As Integer = -1, Optional ByRef P3 As MOD_3D_Project.Project3D_Deep = Nothing)
            If iStage >= 0 Then WriteStageNumber(iStage, P3)
            Text.AppendLine(Msg)
            If MyFile IsNot Nothing Then MyFile.WriteLine(Msg)
        End Sub

        Public Sub WriteStageNumber(ByVal iStage As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            WriteMsg("---- Stage " & CStr(iStage) & " ----")
        End Sub

        ''' <summary>
        ''' Writes the results of each analysed stage: per wall the largest moments and shears, the largest
        ''' deflection and the toe safety factor (a gravity wall also its weight, driving and resisting forces,
        ''' overturning, sliding and bearing safety factors and base pressures); per active support its load and
        ''' the load per unit length (load / horizontal spacing) and its structural and geotechnical check ratios.
        ''' Units as the section drawing labels them.
        ''' </summary>
        Public Sub WriteResultSummary(ByRef DS As MOD_DesignSectionClass.DesignSection)
            Dim MyI As MODprojectInfo.ProjectInformation = DS.ProjectInfo
            WriteMsg("Results of design section " & DS.Name)
            For n As Integer = 0 To DS.GetNumberOfStages
                WriteMsg("Stage " & n & " (" & DS.Staging(0).S(n).Name & ")")
                For w As Integer = 0 To If(DS.UseRightWall, DS.GetNumberOfWalls, 0)
                    Dim R As WallResults = DS.Staging(w).Wres, ST As MOD_StageClass.Stage = DS.Staging(w).S(n)
                    If R.M Is Nothing OrElse n > R.M.GetUpperBound(1) OrElse Not ST.BaseWallIsActive Then Continue For
                    Dim DXmax As Double = 0
                    For i As Integer = 0 To Math.Min(R.dx.GetUpperBound(0), R.EL.GetUpperBound(0))
                        If Math.Abs(R.dx(i, n)) > Math.Abs(DXmax) Then DXmax = R.dx(i, n)
                    Next
                    WriteMsg("  Wall " & w & ": moment max " & Math.Round(R.MmaxST(n), 2) & " / min " & Math.Round(R.MminST(n), 2) & " " & MyI.UnitM &
                             ", shear max " & Math.Round(R.VmaxST(n), 2) & " / min " & Math.Round(R.VminST(n), 2) & " " & MyI.UnitF &
                             ", deflection max " & Math.Round(DXmax, 3) & " " & MyI.UnitD & ", toe safety factor " & Math.Round(ST.ToeFS, 3) & If(ST.HasFailed, " (the wall fails in this stage)", ""))
                    Dim G As MOD_RT_WALL.RT_Wall_Results = DS.Staging(w).RT_Wal.MyResults
                    If Not DS.Staging(w).MyWall.UseRT_Wall OrElse G.FSrot Is Nothing OrElse n > G.FSrot.GetUpperBound(0) Then Continue For
                    WriteMsg("  Gravity wall " & w & ": weight " & Math.Round(G.Wwall(n), 2) & " " & MyI.UnitF & ", driving force " & Math.Round(G.FxDR(n), 2) & " " & MyI.UnitF & ", resisting force " & Math.Round(G.FXres(n), 2) & " " & MyI.UnitF &
                             ", overturning safety factor " & Math.Round(ST.ToeFSrot, 3) & ", sliding safety factor " & Math.Round(ST.ToeFSpas, 3) & ", bearing safety factor " & Math.Round(ST.FS_Bearing, 3) &
                             ", base pressures " & Math.Round(G.qMax(n), 2) & " / " & Math.Round(G.qMin(n), 2) & " " & MyI.UnitS)
                Next
                For j As Integer = 0 To DS.Supports.Count - 1
                    Dim SP As MOD_Supports.Support = DS.Supports(j)
                    If SP.IsActive Is Nothing OrElse n > SP.IsActive.GetUpperBound(0) OrElse Not SP.IsActive(n) OrElse SP.Fx Is Nothing OrElse n > SP.Fx.GetUpperBound(0) Then Continue For
                    WriteMsg("  Support " & j & " (" & If(SP.Type >= 0 AndAlso SP.Type <= 6, {"tieback", "strut", "raker", "slab", "fixed support", "spring", "wale"}(SP.Type), "type " & SP.Type) & " at " & Math.Round(SP.Z, 2) & " " & MyI.UnitL & "): load " & Math.Round(SP.Fx(n), 2) & " " & MyI.UnitF.Replace("/" & MyI.UnitL, "") &
                             ", " & Math.Round(SP.Fx(n) / SP.S, 2) & " " & MyI.UnitF & " along the wall" &
                             If(SP.StressCheckSTR Is Nothing OrElse n > SP.StressCheckSTR.GetUpperBound(0), "", ", structural check " & SP.StressCheckSTR(n) & ", geotechnical check " & SP.StressCheckGEO(n)))
                Next
            Next
        End Sub

        ''' <summary>Writes the factors of one case of a soil code as a table, a line a row.</summary>
        Public Sub WriteSoilCodeCaseTable(ByRef Code As MOD_SoilCodes.General_SoilCode, ByVal CaseIndex As Integer)
            Dim s(,) As String = Nothing
            GenerateSoilCodeCaseTableVertical(s, Code.S(CaseIndex), True, Code.Name, True, True, True, True, False)
            If s Is Nothing Then Exit Sub
            For i As Integer = 0 To s.GetUpperBound(0)
                Dim Row As String = ""
                For j As Integer = 0 To s.GetUpperBound(1)
                    Row &= If(j = 0, "", vbTab) & s(i, j)
                Next
                WriteMsg(Row)
            Next
        End Sub
    End Class

End Module
