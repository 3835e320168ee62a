' ModMain.Stages: inserting and deleting a construction stage of a design section (FRM_StageCoord),
' and the global views of the project's design sections, unit settings and program version.
Partial Module ModMain

    ''' <summary>The design sections of the current project (Project3D.DesignSections).</summary>
    Public ReadOnly Property DesignSections As MOD_DesignSectionClass.DesignSection()
        Get
            If MOD_3D_Project.Project3D Is Nothing Then Return Nothing
            Return MOD_3D_Project.Project3D.DesignSections
        End Get
    End Property

    ''' <summary>The unit settings of the current project (Project3D.GeneralInfo).</summary>
    Public ReadOnly Property GeneralInfo As MODprojectInfo.ProjectInformation
        Get
            If MOD_3D_Project.Project3D Is Nothing Then Return New MODprojectInfo.ProjectInformation
            Return MOD_3D_Project.Project3D.GeneralInfo
        End Get
    End Property

    ''' <summary>The version of the program as the hardware key stores it (MyVersion as text); a key of another version counts as absent.</summary>
    Public ReadOnly Property VerDes As String
        Get
            Return MyVersion.ToString(Globalization.CultureInfo.InvariantCulture)
        End Get
    End Property

    ''' <summary>
    ''' Inserts a new stage after stage i of DS: on every wall a copy of stage i, and in every
    ''' staged item of the section (supports, support elements, soil zones, MSE walls, surcharges,
    ''' line and moment loads, prescribed loads, wall elements, heel blocks) a new stage entry
    ''' that repeats the entry of stage i; train loads get one more stage at the end.
    ''' </summary>
    Public Sub InsertStage(ByVal i As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        If DS Is Nothing Then Exit Sub
        Dim nOld As Integer = DS.GetNumberOfStages + 1          ' stages 0 .. nOld-1
        If nOld <= 0 Then
            DS.AddStage(P3) : Exit Sub
        End If
        i = Math.Max(0, Math.Min(i, nOld - 1))
        For Each H As MOD_StageHolders.StageHolder In DS.Staging
            If i >= H.S.Count Then Continue For
            Dim S1 As New MOD_StageClass.Stage
            H.S(i).Copy(S1, True, True, True, False)
            S1.Name = H.S(i).Name & " (copy)"
            S1.IsCalculated = False
            H.S.Insert(i + 1, S1)
        Next
        For Each SP As MOD_Supports.Support In DS.Supports
            SP.AddStage(nOld)
            For k As Integer = nOld To i + 2 Step -1
                SP.CopyStage(k - 1, k)
            Next
            SP.CopyStage(i, i + 1)
        Next
        For Each SE As SupportElement In DS.SupportElements
            SE.InsertStage(i)
        Next
        MOD_SoilZone.SoilZone.InsertStage(i, DS.SoilZones)
        If DS.MSEwalls IsNot Nothing Then
            For Each M As MSEwall In DS.MSEwalls
                If M IsNot Nothing Then M.InsertStage(i)
            Next
        End If
        For Each SU As Surcharge In DS.Surcharges
            SU.IsActive = StageInsert(SU.IsActive, i) : SU.Z = StageInsert(SU.Z, i) : SU.qZ = StageInsert(SU.qZ, i) : SU.qX = StageInsert(SU.qX, i)
        Next
        For Each LL As MOD_LineLoads.LineLoad In DS.LineLoads
            LL.IsActive = StageInsert(LL.IsActive, i) : LL.Z = StageInsert(LL.Z, i) : LL.Pz = StageInsert(LL.Pz, i) : LL.Px = StageInsert(LL.Px, i)
        Next
        For k As Integer = 0 To DS.MomentLoads.Count - 1
            Dim ML As MOD_PARATIE.MomentLoad = DS.MomentLoads(k)
            ML.IsActive = StageInsert(ML.IsActive, i) : ML.M = StageInsert(ML.M, i)
            DS.MomentLoads(k) = ML
        Next
        For Each PL As MOD_PrescribedConditions.PrescribedLoad In DS.PrescribedLoads
            PL.IsActive = StageInsert(PL.IsActive, i)
        Next
        For Each WE As MOD_WallElements.WallElement In DS.WallElements
            WE.IsActive = StageInsert(WE.IsActive, i)
        Next
        For Each HB As MOD_HeelBlocks.HeelBlock In DS.HeelBlocks
            HB.IsActive = StageInsert(HB.IsActive, i)
            HB.ResetResults(nOld)
        Next
        For Each TT As MOD_SubwayAlignment.TrainTrackLoad In DS.Trains
            TT.SetNumberOfStages(nOld, True)
        Next
        DS.Nstages = DS.GetNumberOfStages
        DS.IsCalculated = False
    End Sub

    ''' <summary>
    ''' Deletes stage i of DS on every wall and in every staged item of the section (as
    ''' InsertStage); the last remaining stage is kept.
    ''' </summary>
    Public Sub DeleteStage(ByVal i As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        If DS Is Nothing Then Exit Sub
        Dim nOld As Integer = DS.GetNumberOfStages + 1
        If nOld <= 1 OrElse i < 0 OrElse i >= nOld Then Exit Sub
        Dim nNew As Integer = nOld - 2                            ' last stage index afterwards
        For Each H As MOD_StageHolders.StageHolder In DS.Staging
            If i < H.S.Count Then H.S.RemoveAt(i)
        Next
        For Each SP As MOD_Supports.Support In DS.Supports
            SP.DeleteStage(i, nNew)
        Next
        For Each SE As SupportElement In DS.SupportElements
            SE.DeleteStage(i, nNew)
        Next
        MOD_SoilZone.SoilZone.DeleteStage(i, DS.SoilZones)
        If DS.MSEwalls IsNot Nothing Then
            For Each M As MSEwall In DS.MSEwalls
                If M IsNot Nothing Then M.DeleteStage(i)
            Next
        End If
        For Each SU As Surcharge In DS.Surcharges
            SU.IsActive = StageRemove(SU.IsActive, i) : SU.Z = StageRemove(SU.Z, i) : SU.qZ = StageRemove(SU.qZ, i) : SU.qX = StageRemove(SU.qX, i)
        Next
        For Each LL As MOD_LineLoads.LineLoad In DS.LineLoads
            LL.IsActive = StageRemove(LL.IsActive, i) : LL.Z = StageRemove(LL.Z, i) : LL.Pz = StageRemove(LL.Pz, i) : LL.Px = StageRemove(LL.Px, i)
        Next
        For k As Integer = 0 To DS.MomentLoads.Count - 1
            Dim ML As MOD_PARATIE.MomentLoad = DS.MomentLoads(k)
            ML.IsActive = StageRemove(ML.IsActive, i) : ML.M = StageRemove(ML.M, i)
            DS.MomentLoads(k) = ML
        Next
        For Each PL As MOD_PrescribedConditions.PrescribedLoad In DS.PrescribedLoads
            PL.IsActive = StageRemove(PL.IsActive, i)
        Next
        For Each WE As MOD_WallElements.WallElement In DS.WallElements
            WE.IsActive = StageRemove(WE.IsActive, i)
        Next
        For Each HB As MOD_HeelBlocks.HeelBlock In DS.HeelBlocks
            HB.IsActive = StageRemove(HB.IsActive, i)
            HB.ResetResults(nNew)
        Next
        For Each TT As MOD_SubwayAlignment.TrainTrackLoad In DS.Trains
            TT.SetNumberOfStages(nNew, True)
        Next
        DS.Nstages = DS.GetNumberOfStages
        If DS.StageCur > DS.Nstages Then DS.StageCur = DS.Nstages
        DS.IsCalculated = False
    End Sub

    ''' <summary>A per-stage array with a copy of entry i inserted after it (unchanged when i is out of range).</summary>
    Private Function StageInsert(Of T)(ByVal A() As T, ByVal i As Integer) As T()
        If A Is Nothing OrElse i < 0 OrElse i > A.GetUpperBound(0) Then Return A
        Dim L As New List(Of T)(A)
        L.Insert(i + 1, A(i))
        Return L.ToArray()
    End Function

    ''' <summary>A per-stage array without entry i (kept when it has a single entry).</summary>
    Private Function StageRemove(Of T)(ByVal A() As T, ByVal i As Integer) As T()
        If A Is Nothing OrElse A.Length < 2 OrElse i < 0 OrElse i > A.GetUpperBound(0) Then Return A
        Dim L As New List(Of T)(A)
        L.RemoveAt(i)
        Return L.ToArray()
    End Function

    ''' <summary>As StageInsert for an array of rows by stage (columns).</summary>
    Private Function StageInsert(ByVal A(,) As Double, ByVal i As Integer) As Double(,)
        If A Is Nothing OrElse i < 0 OrElse i > A.GetUpperBound(1) Then Return A
        Dim n As Integer = A.GetUpperBound(1) + 1
        Dim B(A.GetUpperBound(0), n) As Double
        For r As Integer = 0 To A.GetUpperBound(0)
            For c As Integer = 0 To n
                B(r, c) = A(r, If(c <= i, c, c - 1))
            Next
        Next
        Return B
    End Function

    ''' <summary>As StageRemove for an array of rows by stage (columns).</summary>
    Private Function StageRemove(ByVal A(,) As Double, ByVal i As Integer) As Double(,)
        If A Is Nothing OrElse A.GetUpperBound(1) < 1 OrElse i < 0 OrElse i > A.GetUpperBound(1) Then Return A
        Dim n As Integer = A.GetUpperBound(1) - 1
        Dim B(A.GetUpperBound(0), n) As Double
        For r As Integer = 0 To A.GetUpperBound(0)
            For c As Integer = 0 To n
                B(r, c) = A(r, If(c < i, c, c + 1))
            Next
        Next
        Return B
    End Function

End Module
