Imports System.Math
Imports System.Reflection

Module MOD_DesignSectionClass

    ''' <summary>
    ''' Kinds of items that a design-section tag names. The tag's prefix tells the kind.
    ''' </summary>
    Public Enum ItemTypes
        None = -1
        Support = 99
        SupportElement = 112
        Tunnel = 3
        TunnelGrade = 4
        ExcavationAreaFace = 5
        TurnkeyPiperun = 6
        HeelBlock = 7
    End Enum

    ''' <summary>Item kinds as the FE model names them; the values match ItemTypes.</summary>
    Public Enum enum_AllItems
        none = -1
        support = 99
        supportElement = 112
        tunnel = 3
        heelBlock = 7
    End Enum

    ''' <summary>Shape of the excavation a section models (DesignSection.ShapeType).</summary>
    Public Enum ShapeType
        PlaneStrain = 0
        Trench = 1
        ConsTrench = 2
        Axisymmetric = 3
    End Enum

    ''' <summary>
    ''' Hands out the tags of the items of one design section (supports, support elements, heel
    ''' blocks) and finds an item from its tag. A tag is a prefix and a running number, e.g.
    ''' "SUP_3"; tunnel instances carry "TUN_n" tags given by their own command.
    ''' </summary>
    Public Class DesignSectionTagManager
        Public Const SupportPrefix As String = "SUP_"
        Public Const SupportElementPrefix As String = "SUPE_"
        Public Const TunnelPrefix As String = "TUN_"
        Public Const HeelBlockPrefix As String = "HB_"
        Public SupportCounter As Integer
        Public SupportElementCounter As Integer
        Public HeelBlockCounter As Integer

        Public Shared Function ItemTypeFromTag(ByVal Tag As String) As ItemTypes
            If String.IsNullOrEmpty(Tag) Then Return ItemTypes.None
            If Tag.StartsWith(SupportElementPrefix) Then Return ItemTypes.SupportElement
            If Tag.StartsWith(SupportPrefix) Then Return ItemTypes.Support
            If Tag.StartsWith(TunnelPrefix) Then Return ItemTypes.Tunnel
            If Tag.StartsWith(HeelBlockPrefix) Then Return ItemTypes.HeelBlock
            Return ItemTypes.None
        End Function

        Public Sub SetNextTagSupport()
            SupportCounter += 1
        End Sub
        Public Function ReturnCurrentSupportTag() As String
            Return SupportPrefix & SupportCounter
        End Function
        Public Function ReturnSetNextSupportElementTag() As String
            SupportElementCounter += 1
            Return SupportElementPrefix & SupportElementCounter
        End Function

        ''' <summary>Gives the last support of DS the next support tag.</summary>
        Public Sub SetLastSupportTagAndIndex(ByRef DS As DesignSection)
            If DS.Supports.Count = 0 Then Exit Sub
            SetNextTagSupport()
            DS.Supports(DS.Supports.Count - 1).Tag = ReturnCurrentSupportTag()
        End Sub

        ''' <summary>Returns the next heel block tag, for the heel block about to be added to DS.</summary>
        Public Function SetLastHeelBlockTagAndIndex(ByRef DS As DesignSection) As String
            HeelBlockCounter = Math.Max(HeelBlockCounter, DS.HeelBlocks.Count) + 1
            Return HeelBlockPrefix & HeelBlockCounter
        End Function

        Public Function ReturnSupportFromTag(ByRef DS As DesignSection, ByVal Tag As String) As MOD_Supports.Support
            For Each SP As MOD_Supports.Support In DS.Supports
                If SP.Tag = Tag Then Return SP
            Next
            Return Nothing
        End Function
        Public Function ReturnSupportElementFromTag(ByRef DS As DesignSection, ByVal Tag As String) As SupportElement
            For Each SE As SupportElement In DS.SupportElements
                If SE.Tag = Tag Then Return SE
            Next
            Return Nothing
        End Function
        Public Function ReturnTunnelInstanceFromTag(ByRef DS As DesignSection, ByVal Tag As String) As MOD_Tunnels.TunnelInstance
            For Each TI As MOD_Tunnels.TunnelInstance In DS.TunnelInstances
                If TI.Tag = Tag Then Return TI
            Next
            Return Nothing
        End Function

    End Class

    Partial Public Class DesignSection

        Public Enum ExcShape
            PlaneStrain = 0
            Trench = 1
            ConsTrench = 2
            Axisymmetric = 3
        End Enum

        Public Enum StageAnalysisTypes
            PlasticAnalysis = 0
            CoupledConsolidationAnalysis = 1
            CphiReductionAnalysis = 2
            DynamicAnalysis = 3
        End Enum

        '---------------- identity and links
        Public Name As String = "Design Section"
        Public LinkToDesignSection As Boolean
        Public LinkIndex As Integer = -1
        Public DoNotLinkAnalysisType As Boolean
        Public IsCalculated As Boolean
        Public UpdateBitmapsNow As Boolean
        Public MyPlanDetect As New MOD_NewDrawingFunctions.DetectionPath

        '---------------- units, plot window
        Public ProjectInfo As New MODprojectInfo.ProjectInformation
        Public MyInfo As New MODprojectInfo.ProjectInformation
        Public GlobalXY As New MODgraphs.GraphSetting

        '---------------- walls and stages
        Public Staging As New List(Of MOD_StageHolders.StageHolder)
        Public Nstages As Integer
        Public StageCur As Integer
        Public UseRightWall As Boolean
        Public ReqWall() As MOD_Walls.Wall
        Public ReqWall_IsDetermined() As Boolean
        Public WallElements As New List(Of MOD_WallElements.WallElement)
        Public HeelBlocks As New List(Of MOD_HeelBlocks.HeelBlock)
        Public MSEwalls() As MSEwall
        Public ShapeType As Integer
        Public ExcavationLength As Double
        Public AngleFromY As Double
        Public BoringIndex As Integer = 1
        Public UseCustomLineMode As Boolean
        Public LayerLines As New List(Of ModBorings.SurfaceLine)
        Public Soil_Changes As New List(Of MOD_PARATIE.SOIL_CHANGE)
        Public SoilZones As New List(Of MOD_SoilZone.SoilZone)
        Public SPTindex As Integer = -1
        Public CPTindex As Integer = -1
        Public Soil_Equation As New Soil_Equations

        '---------------- supports and loads
        Public Supports As New List(Of MOD_Supports.Support)
        Public SupportElements As New List(Of SupportElement)
        Public WaleBeams As New List(Of MOD_WaleBeams.WaleBeam)
        Public TagManager As New DesignSectionTagManager
        Public Surcharges As New List(Of Surcharge)
        Public LineLoads As New List(Of MOD_LineLoads.LineLoad)
        Public MomentLoads As New List(Of MOD_PARATIE.MomentLoad)
        Public PrescribedLoads As New List(Of MOD_PrescribedConditions.PrescribedLoad)
        Public Trains As New List(Of MOD_SubwayAlignment.TrainTrackLoad)
        Public TunnelInstances As New List(Of MOD_Tunnels.TunnelInstance)
        Public SoilNails As New List(Of MOD_SlopeStabl.SoilNail)
        Public SoilNailFacings As New List(Of Object)
        Public SoilReinforcements As New List(Of SoilReinforcement)
        Public EmbankmentEffectOnPiles As Integer = -1
        Public ConsiderSOEeffectOnFootingPiles As Boolean
        Public AutoTiebackMethod As Integer = -1
        Public OptionNoTension As Boolean

        '---------------- analysis settings
        Public UseConventional As Boolean = True
        Public UseSprings As Boolean
        Public UseFE As Boolean
        Public NL_ANALYSIS_TYPE As Integer
        Public PARATIE_Mesh As Double = 0.5
        Public OptUseDistributionSurchargeApproachLEM As Integer
        Public OptUseDistributionSVEImpactApproachLEM As Integer
        Public EQ_SeismicModeTwoWalls As Integer
        Public UpdateSuAtEveryStage As Boolean
        Public UseActiveFactorBelowExcavation As Boolean
        Public UseSlopeFSforClough As Boolean
        Public UseCNmethodForSupportStiffness As Boolean
        Public UseCustomResultAxisElevation As Boolean
        Public CustomAxisElevationDifference As Double
        Public SlopeSR() As MOD_SlopeStabl.SlopeSearch = {New MOD_SlopeStabl.SlopeSearch}
        Public FE_HardeningSoil_Solution As Integer
        Public FE_TensionCutoffMode As Integer
        Public FE_RefineMeshSurfaces As Boolean
        ' FE mesh settings: coarseness 0 (very coarse) to 4 (very fine), the FE engine's solver
        ' (0 Newton with line search, 1 modified Newton, 2 Krylov Newton) and the spacing of the
        ' points on refined layer surfaces (-1 default: under the ground surface points)
        Public FE_MeshCoarseness As Integer = 1
        Public FE_SolverAlgorithm As Integer
        Public FE_MeshRefineDX As Double = -1
        Public FEMenableK0Conditions As Boolean
        Public femInteractorSYS As systematicInteractor
        Public FEM_sectionLines As New List(Of Object)

        '---------------- codes and design
        Public ConcCodeIndex As Integer
        Public MySteelCode As Integer
        Public SteelCodeIndex As Integer
        Public TimberCodeIndex As Integer
        Public MySupportSteelCodeULT As Integer
        Public MySupportSteelCodeALL As Integer
        Public MySupportConcCodeULT As Integer
        Public MySupportConcCodeALL As Integer
        Public UseServiceConcreteCodeIfApplicable As Boolean
        Public Crack_AllowWidth_LongTerm As Double
        Public Crack_AllowWidth_ShortTerm As Double
        Public SizeStandard As Integer
        Public DoNotPerformStructuralDesign As Boolean
        Public DEEP_RED As New MOD_Redesign.DEEP_Redesign
        Public Auto_Redesign_Wall As Boolean
        Public Auto_Redesign_Supports As Boolean

        '---------------- statistics
        Public STAT_Use As Boolean
        Public STAT_nITER As Integer = 100
        Public STAT_Confidence As Double = 95
        Public STAT_AutoSTRconfidence As Boolean

        '---------------- results
        Public STRmax As Double
        Public MyWarnings As New List(Of Warning)
        Public Results As New MOD_OtherResults.OtherDeepEXresults
        Public WallResult As New List(Of Object)
        Public TunnelSettlementResults As New List(Of MOD_TunnelSettlementCalcs.TunnelSettlementResults2D)
        Public FemSurfaceSettlementResults As New List(Of MOD_TunnelSettlementCalcs.TunnelSettlementResults2D)

        '================ construction
        ''' <summary>
        ''' A new section has one wall (the default wall instance) with one stage (Stage 0): level
        ''' ground at the wall top on both sides, reaching one wall length away, water at the wall
        ''' toe (9.81 kN/m3 of water, in the project's unit) and the base wall active.
        ''' </summary>
        Public Sub New()
            Dim H As New MOD_StageHolders.StageHolder
            H.Water = New MODwater.GroundWater With {.g = MODsoils.UnitWeightFromKNm3(9.81, MOD_3D_Project.Project3D.GeneralInfo.UnitSystem)}
            H.MyWall.SetDefault()
            Dim X As Double = H.MyWall.X, Top As Double = H.MyWall.Top, Wd As Double = H.MyWall.W()
            Dim S As New MOD_StageClass.Stage
            S.Name = "Stage 0"
            S.BaseWallIsActive = True
            S.AnyWallIsActive = True
            ReDim S.SurfaceL(1)
            ReDim S.SurfaceR(1)
            S.SurfaceL(0).X = X - H.MyWall.L : S.SurfaceL(0).Y = Top
            S.SurfaceL(1).X = X : S.SurfaceL(1).Y = Top
            S.SurfaceR(0).X = X + Wd : S.SurfaceR(0).Y = Top
            S.SurfaceR(1).X = X + Wd + H.MyWall.L : S.SurfaceR(1).Y = Top
            S.Water.Z = Top - H.MyWall.L
            S.Water.Zexc = S.Water.Z
            H.S.Add(S)
            Staging.Add(H)
            ProjectInfo.Left = S.SurfaceL(0).X
            ProjectInfo.Right = S.SurfaceR(1).X
            ProjectInfo.Top = Top
            ProjectInfo.Bottom = Top - 1.5 * H.MyWall.L
            MyInfo = ProjectInfo
        End Sub

        '================ wall/stage shortcuts
        ''' <summary>The stages of the base (left) wall.</summary>
        Public ReadOnly Property Stages As List(Of MOD_StageClass.Stage)
            Get
                Return Staging(0).S
            End Get
        End Property
        ''' <summary>The stages of the right wall (wall 1), or of the base wall when there is only one.</summary>
        Public ReadOnly Property StagesR As List(Of MOD_StageClass.Stage)
            Get
                Return Staging(Math.Min(1, Staging.Count - 1)).S
            End Get
        End Property
        Public ReadOnly Property MyWall(ByVal Windex As Integer) As MOD_WallTemplate.WallInstance
            Get
                Return Staging(Windex).MyWall
            End Get
        End Property
        Public ReadOnly Property RT_Wal(ByVal Windex As Integer) As RT_Wall
            Get
                Return Staging(Windex).RT_Wal
            End Get
        End Property
        ''' <summary>Index of the project wall section used by wall Windex (wall 0 by default).</summary>
        Public ReadOnly Property MyWallIndex(Optional ByVal Windex As Integer = 0) As Integer
            Get
                Return Staging(Windex).MyWall.MyWallIndex
            End Get
        End Property
        Public ReadOnly Property UseRT_Wall(ByVal Windex As Integer) As Boolean
            Get
                Return Staging(Windex).MyWall.UseRT_Wall
            End Get
        End Property
        ''' <summary>Groundwater settings (unit weight) of wall Windex.</summary>
        Public ReadOnly Property Water(ByVal Windex As Integer) As MODwater.GroundWater
            Get
                Return Staging(Windex).Water
            End Get
        End Property
        ''' <summary>Water levels of wall Windex in stage MyN.</summary>
        Public ReadOnly Property Water(ByVal Windex As Integer, ByVal MyN As Integer) As MODwater.GroundWaterStageData
            Get
                Return Staging(Windex).S(MyN).Water
            End Get
        End Property

        ''' <summary>Index of the last stage (stages are numbered 0..GetNumberOfStages).</summary>
        Public Function GetNumberOfStages() As Integer
            If Staging.Count = 0 Then Return -1
            Return Staging(0).S.Count - 1
        End Function
        ''' <summary>Index of the last wall (walls are numbered 0..GetNumberOfWalls).</summary>
        Public Function GetNumberOfWalls() As Integer
            Return Staging.Count - 1
        End Function

        ''' <summary>
        ''' Makes N the last wall index. New walls start as copies of the last existing wall with
        ''' its stages and water; walls beyond N are removed.
        ''' </summary>
        Public Sub SetNumberOfWalls(ByVal N As Integer)
            If N < 0 Then N = 0
            While Staging.Count - 1 > N
                Staging.RemoveAt(Staging.Count - 1)
            End While
            While Staging.Count - 1 < N
                Dim Last As MOD_StageHolders.StageHolder = Staging(Staging.Count - 1)
                Dim H As New MOD_StageHolders.StageHolder
                Last.MyWall.Copy(H.MyWall, True)
                H.Water = Last.Water
                For Each S0 As MOD_StageClass.Stage In Last.S
                    Dim S1 As New MOD_StageClass.Stage
                    S0.Copy(S1, True, True, True, True)
                    H.S.Add(S1)
                Next
                Staging.Add(H)
            End While
            UseRightWall = (Staging.Count > 1)
        End Sub

        ''' <summary>The project wall section of wall Windex.</summary>
        Public Function GetWallSection(ByVal Windex As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep) As MOD_Walls.Wall
            Return P3.WallSections(Staging(Windex).MyWall.MyWallIndex)
        End Function

        ''' <summary>
        ''' Appends a stage after the last one. On every wall the new stage is a copy of the last
        ''' stage (surfaces, water, wall activation), named "Stage n"; every staged item of the
        ''' section gets a new stage entry that repeats its last one.
        ''' </summary>
        Public Sub AddStage(ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim NS As Integer = GetNumberOfStages() + 1
            For Each H As MOD_StageHolders.StageHolder In Staging
                Dim S1 As New MOD_StageClass.Stage
                If H.S.Count > 0 Then H.S(H.S.Count - 1).Copy(S1, True, True, True, False)
                S1.Name = "Stage " & NS
                S1.IsCalculated = False
                H.S.Add(S1)
            Next
            For Each SP As MOD_Supports.Support In Supports
                SP.AddStage(NS)
            Next
            For Each SE As SupportElement In SupportElements
                SE.AddStage()
            Next
            MOD_SoilZone.SoilZone.AddStage(SoilZones)
            For Each SU As Surcharge In Surcharges
                SU.RedimPreserveStages(NS)
                If NS > 0 Then
                    SU.IsActive(NS) = SU.IsActive(NS - 1)
                    For k As Integer = 0 To 1
                        SU.Z(k, NS) = SU.Z(k, NS - 1)
                        SU.qZ(k, NS) = SU.qZ(k, NS - 1)
                        SU.qX(k, NS) = SU.qX(k, NS - 1)
                    Next
                End If
            Next
            For i As Integer = 0 To LineLoads.Count - 1
                Dim LL As MOD_LineLoads.LineLoad = LineLoads(i)
                RedimLineLoad(LL, NS)
                LineLoads(i) = LL
            Next
            For Each WE As MOD_WallElements.WallElement In WallElements
                ReDim Preserve WE.IsActive(NS)
                If NS > 0 Then WE.IsActive(NS) = WE.IsActive(NS - 1)
            Next
            For Each TT As MOD_SubwayAlignment.TrainTrackLoad In Trains
                TT.SetNumberOfStages(NS, True)
            Next
            If MSEwalls IsNot Nothing Then
                For Each M As MSEwall In MSEwalls
                    If M IsNot Nothing Then M.AddStage()
                Next
            End If
            Nstages = NS
            IsCalculated = False
        End Sub

        ''' <summary>
        ''' Adds the right wall (wall 1) as a mirror of wall 0 across the excavation, with the same
        ''' stages, and places it at the far end of wall 0's excavation surface.
        ''' </summary>
        Public Sub AddRightWall(ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If Staging.Count < 2 Then SetNumberOfWalls(1)
            MOD_DeepCommandCenter.DeepCommandCenter.ADD_RIGHTWALL(Staging(0).S, Staging(1).S, ProjectInfo, Me, P3)
            UseRightWall = True
        End Sub

        ''' <summary>
        ''' Removes the items tied to wall Windex (already taken out of Staging): its supports,
        ''' wall elements, line loads, prescribed and moment loads. Items on later walls move one
        ''' wall index down.
        ''' </summary>
        Public Sub RemoveWallItems(ByVal Windex As Integer, ByVal nDES As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            For i As Integer = Supports.Count - 1 To 0 Step -1
                Dim SP As MOD_Supports.Support = Supports(i)
                If SP.WallIndex = Windex OrElse SP.WallIndexEnd = Windex Then
                    Supports.RemoveAt(i)
                Else
                    If SP.WallIndex > Windex Then SP.WallIndex -= 1
                    If SP.WallIndexEnd > Windex Then SP.WallIndexEnd -= 1
                End If
            Next
            For i As Integer = WallElements.Count - 1 To 0 Step -1
                If WallElements(i).WallIndex = Windex Then
                    WallElements.RemoveAt(i)
                ElseIf WallElements(i).WallIndex > Windex Then
                    WallElements(i).WallIndex -= 1
                End If
            Next
            For i As Integer = LineLoads.Count - 1 To 0 Step -1
                If LineLoads(i).IsOnWall AndAlso LineLoads(i).WallIndex = Windex Then
                    LineLoads.RemoveAt(i)
                ElseIf LineLoads(i).WallIndex > Windex Then
                    Dim LL As MOD_LineLoads.LineLoad = LineLoads(i)
                    LL.WallIndex -= 1
                    LineLoads(i) = LL
                End If
            Next
            For i As Integer = PrescribedLoads.Count - 1 To 0 Step -1
                If PrescribedLoads(i).WallIndex = Windex Then
                    PrescribedLoads.RemoveAt(i)
                ElseIf PrescribedLoads(i).WallIndex > Windex Then
                    Dim PL As MOD_PrescribedConditions.PrescribedLoad = PrescribedLoads(i)
                    PL.WallIndex -= 1
                    PrescribedLoads(i) = PL
                End If
            Next
            For i As Integer = MomentLoads.Count - 1 To 0 Step -1
                If MomentLoads(i).WallIndex = Windex Then
                    MomentLoads.RemoveAt(i)
                ElseIf MomentLoads(i).WallIndex > Windex Then
                    Dim ML As MOD_PARATIE.MomentLoad = MomentLoads(i)
                    ML.WallIndex -= 1
                    MomentLoads(i) = ML
                End If
            Next
            For Each SU As Surcharge In Surcharges
                If SU.IsOnWall AndAlso SU.WallIndex > Windex Then SU.WallIndex -= 1
            Next
            UseRightWall = (Staging.Count > 1)
            IsCalculated = False
        End Sub

        ''' <summary>
        ''' Wall Windex's right-side ground is the next wall's left-side ground: the next wall's
        ''' left surface is set to this wall's right surface in every stage.
        ''' </summary>
        Public Sub PassStageSurfaceToNextWall(ByVal Windex As Integer)
            If Windex < 0 OrElse Windex >= Staging.Count - 1 Then Exit Sub
            Dim ST As List(Of MOD_StageClass.Stage) = Staging(Windex).S
            Dim STN As List(Of MOD_StageClass.Stage) = Staging(Windex + 1).S
            For i As Integer = 0 To Math.Min(ST.Count, STN.Count) - 1
                If ST(i).SurfaceR Is Nothing Then Continue For
                Dim k As Integer = ST(i).SurfaceR.GetUpperBound(0)
                ReDim STN(i).SurfaceL(k)
                For j As Integer = 0 To k
                    STN(i).SurfaceL(j) = ST(i).SurfaceR(j)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Copies this section into D. Each flag selects a group of fields:
        ''' walls and stages (with water and wall elements), model extents, supports, soils, wall
        ''' and field loads, other items (tunnels, nails, MSE walls ...), codes and redesign
        ''' settings, the name, the link to a parent section, the results, surcharges, and the
        ''' remaining analysis settings. With OptKeepAnalysisType D keeps its own choice of
        ''' analysis methods. Items are copied, never shared.
        ''' </summary>
        Public Sub Copy_DesignSection(ByRef D As DesignSection, ByVal OptWallsAndStages As Boolean, ByVal OptModelExtents As Boolean, ByVal OptSupports As Boolean,
                                      ByVal OptSoils As Boolean, ByVal OptLoads As Boolean, ByVal OptOtherItems As Boolean, ByVal OptCodes As Boolean,
                                      ByVal OptName As Boolean, ByVal OptLinks As Boolean, ByVal OptResults As Boolean, ByVal OptKeepAnalysisType As Boolean,
                                      ByVal OptSurcharges As Boolean, ByVal OptSettings As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If D Is Nothing Then D = New DesignSection
            If D Is Me Then Exit Sub
            Dim Use() As Boolean = {OptWallsAndStages, OptModelExtents, OptSupports, OptSoils, OptLoads, OptOtherItems, OptCodes, OptName, OptLinks, OptResults,
                                    Not OptKeepAnalysisType, OptSurcharges, OptSettings}
            Dim Map As New Dictionary(Of Object, Object)(New ReferenceComparer)
            Map(Me) = D
            For Each F As FieldInfo In GetType(DesignSection).GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                If F.IsInitOnly OrElse F.IsLiteral Then Continue For
                If Not Use(FieldGroup(F.Name)) Then Continue For
                F.SetValue(D, DeepCopy(F.GetValue(Me), Map))
            Next
            D.Nstages = D.GetNumberOfStages()
            D.UseRightWall = D.Staging.Count > 1
        End Sub

        ''' <summary>The flag group (index into Copy_DesignSection's flags) of a field.</summary>
        Private Shared Function FieldGroup(ByVal FieldName As String) As Integer
            Select Case FieldName
                Case "Staging", "Nstages", "StageCur", "UseRightWall", "WallElements", "HeelBlocks", "UseCustomResultAxisElevation", "CustomAxisElevationDifference"
                    Return 0
                Case "ProjectInfo", "MyInfo", "GlobalXY", "ShapeType", "ExcavationLength", "AngleFromY", "MyPlanDetect"
                    Return 1
                Case "Supports", "SupportElements", "WaleBeams", "TagManager", "AutoTiebackMethod", "OptionNoTension"
                    Return 2
                Case "BoringIndex", "UseCustomLineMode", "LayerLines", "Soil_Changes", "SoilZones", "SPTindex", "CPTindex", "Soil_Equation"
                    Return 3
                Case "LineLoads", "MomentLoads", "PrescribedLoads", "Trains", "EmbankmentEffectOnPiles", "ConsiderSOEeffectOnFootingPiles"
                    Return 4
                Case "TunnelInstances", "SoilNails", "SoilNailFacings", "SoilReinforcements", "MSEwalls"
                    Return 5
                Case "ConcCodeIndex", "MySteelCode", "SteelCodeIndex", "TimberCodeIndex", "MySupportSteelCodeULT", "MySupportSteelCodeALL",
                     "MySupportConcCodeULT", "MySupportConcCodeALL", "UseServiceConcreteCodeIfApplicable", "Crack_AllowWidth_LongTerm",
                     "Crack_AllowWidth_ShortTerm", "SizeStandard", "DoNotPerformStructuralDesign", "DEEP_RED", "Auto_Redesign_Wall",
                     "Auto_Redesign_Supports", "STAT_Use", "STAT_nITER", "STAT_Confidence", "STAT_AutoSTRconfidence"
                    Return 6
                Case "Name"
                    Return 7
                Case "LinkToDesignSection", "LinkIndex", "DoNotLinkAnalysisType"
                    Return 8
                Case "IsCalculated", "UpdateBitmapsNow", "STRmax", "MyWarnings", "Results", "WallResult", "TunnelSettlementResults",
                     "FemSurfaceSettlementResults", "ReqWall", "ReqWall_IsDetermined", "femInteractorSYS", "FEM_sectionLines"
                    Return 9
                Case "UseConventional", "UseSprings", "UseFE", "NL_ANALYSIS_TYPE"
                    Return 10
                Case "Surcharges"
                    Return 11
                Case Else
                    Return 12
            End Select
        End Function

        ''' <summary>Compares keys by reference, for the map of objects already copied.</summary>
        Private Class ReferenceComparer
            Implements IEqualityComparer(Of Object)
            Public Overloads Function Equals(ByVal x As Object, ByVal y As Object) As Boolean Implements IEqualityComparer(Of Object).Equals
                Return ReferenceEquals(x, y)
            End Function
            Public Overloads Function GetHashCode(ByVal obj As Object) As Integer Implements IEqualityComparer(Of Object).GetHashCode
                Return System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(obj)
            End Function
        End Class

        ''' <summary>
        ''' A copy of O with every field copied in turn, so the copy shares no list, array or item
        ''' with O. Objects met twice are copied once (Map). Framework objects other than arrays and
        ''' collections are cloned when they can be (paths, pens, bitmaps) and shared otherwise
        ''' (strings, forms); the project itself is shared.
        ''' </summary>
        Private Shared Function DeepCopy(ByVal O As Object, ByVal Map As Dictionary(Of Object, Object)) As Object
            If O Is Nothing Then Return Nothing
            Dim T As Type = O.GetType()
            If T.IsPrimitive OrElse T.IsEnum OrElse TypeOf O Is String OrElse TypeOf O Is Decimal Then Return O
            If TypeOf O Is [Delegate] OrElse TypeOf O Is MOD_3D_Project.Project3D_Deep OrElse TypeOf O Is Type Then Return O
            If Not T.IsValueType Then
                Dim Found As Object = Nothing
                If Map.TryGetValue(O, Found) Then Return Found
            End If
            If T.IsArray Then
                Dim A As Array = DirectCast(O, Array)
                Dim Lengths(A.Rank - 1) As Integer
                Dim Lower(A.Rank - 1) As Integer
                For r As Integer = 0 To A.Rank - 1
                    Lengths(r) = A.GetLength(r)
                    Lower(r) = A.GetLowerBound(r)
                Next
                Dim B As Array = Array.CreateInstance(T.GetElementType(), Lengths, Lower)
                Map(O) = B
                Dim Idx(A.Rank - 1) As Integer
                For n As Integer = 0 To A.Length - 1
                    Dim q As Integer = n
                    For r As Integer = A.Rank - 1 To 0 Step -1
                        Idx(r) = Lower(r) + (q Mod Lengths(r))
                        q \= Lengths(r)
                    Next
                    B.SetValue(DeepCopy(A.GetValue(Idx), Map), Idx)
                Next
                Return B
            End If
            Dim Ns As String = If(T.Namespace, "")
            Dim IsFramework As Boolean = Ns = "System" OrElse Ns.StartsWith("System.") OrElse Ns.StartsWith("Microsoft.")
            If IsFramework AndAlso Not Ns.StartsWith("System.Collections") Then
                If TypeOf O Is ICloneable AndAlso Not T.IsValueType Then Return DirectCast(O, ICloneable).Clone()
                Return O
            End If
            Dim C As Object = System.Runtime.Serialization.FormatterServices.GetUninitializedObject(T)
            If Not T.IsValueType Then Map(O) = C
            ' The fields are set through PopulateObjectMembers, whose result is used: a boxed
            ' structure passed as Object is copied on the way in, so setting its fields one by one
            ' would change a copy.
            Dim Members As New List(Of MemberInfo)
            Dim Values As New List(Of Object)
            Dim TT As Type = T
            While TT IsNot Nothing AndAlso TT IsNot GetType(Object) AndAlso TT IsNot GetType(ValueType)
                For Each F As FieldInfo In TT.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                    If F.FieldType.IsPointer OrElse F.IsLiteral Then Continue For
                    Dim V As Object = F.GetValue(O)
                    Members.Add(F)
                    Values.Add(If(Ns.StartsWith("System.Collections") AndAlso (F.Name = "_syncRoot" OrElse F.Name = "comparer" OrElse F.Name = "_comparer"), V, DeepCopy(V, Map)))
                Next
                TT = TT.BaseType
            End While
            C = System.Runtime.Serialization.FormatterServices.PopulateObjectMembers(C, Members.ToArray(), Values.ToArray())
            Return C
        End Function

        ''' <summary>Moves the whole section DX along its X axis.</summary>
        Public Sub MoveDX(ByVal DX As Double)
            For Each H As MOD_StageHolders.StageHolder In Staging
                H.MyWall.X += DX
                For Each S As MOD_StageClass.Stage In H.S
                    S.MoveDX(DX)
                Next
            Next
            For Each SP As MOD_Supports.Support In Supports
                SP.X += DX
            Next
            For Each SU As Surcharge In Surcharges
                If SU.X IsNot Nothing Then
                    For k As Integer = 0 To SU.X.GetUpperBound(0)
                        SU.X(k) += DX
                    Next
                End If
            Next
            For i As Integer = 0 To LineLoads.Count - 1
                Dim LL As MOD_LineLoads.LineLoad = LineLoads(i)
                LL.X += DX
                LineLoads(i) = LL
            Next
            For Each WE As MOD_WallElements.WallElement In WallElements
                WE.X += DX
            Next
            For Each L As ModBorings.SurfaceLine In LayerLines
                L.Move(DX, 0.0#)
            Next
            For i As Integer = 0 To TunnelInstances.Count - 1
                Dim TI As MOD_Tunnels.TunnelInstance = TunnelInstances(i)
                TI.X += DX
                TunnelInstances(i) = TI
            Next
            ProjectInfo.Left += DX
            ProjectInfo.Right += DX
            MyInfo.Left += DX
            MyInfo.Right += DX
            GlobalXY.Xmin += DX
            GlobalXY.Xmax += DX
        End Sub

        '================ levels and geometry
        ''' <summary>Excavation level (the lower ground level) at wall Windex in stage MyN.</summary>
        Public Function GetExcavationLevel(ByVal Windex As Integer, ByVal MyN As Integer) As Double
            Return Staging(Windex).S(MyN).GetExcavationLevel()
        End Function
        Public Shared Function GetExcavationLevel(ByRef ST As MOD_StageClass.Stage) As Double
            Return ST.GetExcavationLevel()
        End Function
        ''' <summary>Difference between the retained and the excavated ground level at the wall.</summary>
        Public Shared Function GetExcavationHeight(ByRef ST As MOD_StageClass.Stage) As Double
            Return ST.GetExcavationHeight()
        End Function
        ''' <summary>Retained ground level: the higher ground level at the wall.</summary>
        Public Shared Function GetGroundLevel(ByRef ST As MOD_StageClass.Stage) As Double
            Return Math.Max(ST.GetSurfaceELleft(), ST.GetSurfaceELright())
        End Function
        ''' <summary>Ground level at the base wall in stage MyN on side Side (1 right, otherwise left).</summary>
        Public Function GroundElev(ByVal MyN As Integer, ByVal Side As Integer) As Double
            If Side > 0 Then Return Staging(0).S(MyN).GetSurfaceELright()
            Return Staging(0).S(MyN).GetSurfaceELleft()
        End Function

        ''' <summary>
        ''' Sets the ground on side Side (1 right, -1 left) of wall Windex level at EL in stages
        ''' FromStage to ToStage.
        ''' </summary>
        Public Sub SetLevelSurface(ByVal EL As Double, ByVal Side As Integer, ByVal Windex As Integer, ByVal FromStage As Integer, ByVal ToStage As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If Windex < 0 OrElse Windex > GetNumberOfWalls() Then Exit Sub
            For n As Integer = Math.Max(FromStage, 0) To Math.Min(ToStage, GetNumberOfStages())
                Dim S As MOD_StageClass.Stage = Staging(Windex).S(n)
                If Side > 0 Then SetDpointArrayY(S.SurfaceR, EL) Else SetDpointArrayY(S.SurfaceL, EL)
            Next
            If Side > 0 Then
                PassStageSurfaceToNextWall(Windex)
            ElseIf Windex > 0 Then
                Dim STP As List(Of MOD_StageClass.Stage) = Staging(Windex - 1).S
                For n As Integer = Math.Max(FromStage, 0) To Math.Min(ToStage, GetNumberOfStages())
                    SetDpointArrayY(STP(n).SurfaceR, EL)
                Next
            End If
        End Sub
        Public Sub SetDpointArrayY(ByRef PT() As Dpoint, ByVal Y As Double)
            If PT Is Nothing Then Exit Sub
            For i As Integer = 0 To PT.GetUpperBound(0)
                PT(i).Y = Y
            Next
        End Sub

        ''' <summary>
        ''' Top of the active part of wall Windex in stage MyN: the base wall top when the base wall
        ''' is active, and with OptIncludeElements the tops of the active wall elements on it.
        ''' Gives W.Top when nothing is active.
        ''' </summary>
        Public Function ReturnActiveWallTop(ByRef W As MOD_WallTemplate.WallInstance, ByVal MyN As Integer, ByVal Windex As Integer, ByVal OptIncludeElements As Boolean) As Double
            Dim Found As Boolean
            Dim Top As Double = Double.MinValue
            If BaseWallIsActive(Windex, MyN) Then Top = W.Top : Found = True
            If OptIncludeElements Then
                For Each WE As MOD_WallElements.WallElement In WallElements
                    If WE.WallIndex = Windex AndAlso ElementIsActive(WE, MyN) Then
                        Top = Math.Max(Top, WE.Top) : Found = True
                    End If
                Next
            End If
            If Not Found Then Return W.Top
            Return Top
        End Function
        ''' <summary>Bottom of the active part of wall Windex in stage MyN, as ReturnActiveWallTop.</summary>
        Public Function ReturnActiveWallBottom(ByRef W As MOD_WallTemplate.WallInstance, ByVal MyN As Integer, ByVal Windex As Integer, ByVal OptIncludeElements As Boolean) As Double
            Dim Found As Boolean
            Dim Bot As Double = Double.MaxValue
            If BaseWallIsActive(Windex, MyN) Then Bot = W.Top - W.L : Found = True
            If OptIncludeElements Then
                For Each WE As MOD_WallElements.WallElement In WallElements
                    If WE.WallIndex = Windex AndAlso ElementIsActive(WE, MyN) Then
                        Bot = Math.Min(Bot, WE.Bottom) : Found = True
                    End If
                Next
            End If
            If Not Found Then Return W.Top - W.L
            Return Bot
        End Function
        ''' <summary>Bottom (toe) of wall Windex.</summary>
        Public Function ReturnActiveWallBottom(ByVal Windex As Integer) As Double
            Return Staging(Windex).MyWall.Top - Staging(Windex).MyWall.L
        End Function
        Private Shared Function ElementIsActive(ByRef WE As MOD_WallElements.WallElement, ByVal MyN As Integer) As Boolean
            If WE.IsActive Is Nothing OrElse MyN < 0 OrElse MyN > WE.IsActive.GetUpperBound(0) Then Return False
            Return WE.IsActive(MyN)
        End Function

        ''' <summary>True when any part of wall Windex (base wall or a wall element) stands in stage MyN.</summary>
        Public Function WallIsActive(ByVal MyN As Integer, ByVal Windex As Integer) As Boolean
            If BaseWallIsActive(Windex, MyN) Then Return True
            For Each WE As MOD_WallElements.WallElement In WallElements
                If WE.WallIndex = Windex AndAlso ElementIsActive(WE, MyN) Then Return True
            Next
            Return False
        End Function
        Public Function BaseWallIsActive(ByVal Windex As Integer, ByVal MyN As Integer) As Boolean
            Return Staging(Windex).S(MyN).BaseWallIsActive
        End Function
        ''' <summary>Stores in every stage of every wall whether the wall stands and its active top and bottom.</summary>
        Public Sub SetStageWallActivations()
            For w As Integer = 0 To GetNumberOfWalls()
                For n As Integer = 0 To Staging(w).S.Count - 1
                    Dim S As MOD_StageClass.Stage = Staging(w).S(n)
                    S.AnyWallIsActive = WallIsActive(n, w)
                    S.WallTopActive = ReturnActiveWallTop(Staging(w).MyWall, n, w, True)
                    S.WallBottomActive = ReturnActiveWallBottom(Staging(w).MyWall, n, w, True)
                Next
            Next
        End Sub

        ''' <summary>Walls active in stage MyN whose width, from X to X + W, holds X; where none does,
        ''' the nearest active walls left and right of X, whose soil holds X.</summary>
        Public Function ListOfWallsAtX(ByVal X As Double, ByVal MyN As Integer) As List(Of Integer)
            Dim L As New List(Of Integer)
            Const Tol As Double = 0.001
            For w As Integer = 0 To GetNumberOfWalls()
                Dim WI As MOD_WallTemplate.WallInstance = Staging(w).MyWall
                If X >= WI.X - Tol AndAlso X <= WI.X + WI.W() + Tol Then
                    If MyN < 0 OrElse MyN > GetNumberOfStages() OrElse WallIsActive(MyN, w) Then L.Add(w)
                End If
            Next
            If L.Count = 0 Then
                Dim wL As Integer = -1, wR As Integer = -1
                For w As Integer = 0 To GetNumberOfWalls()
                    If MyN < 0 OrElse MyN > GetNumberOfStages() OrElse WallIsActive(MyN, w) Then
                        Dim WX As Double = Staging(w).MyWall.X
                        If WX < X AndAlso (wL < 0 OrElse WX > Staging(wL).MyWall.X) Then wL = w
                        If WX > X AndAlso (wR < 0 OrElse WX < Staging(wR).MyWall.X) Then wR = w
                    End If
                Next
                If wL >= 0 Then L.Add(wL)
                If wR >= 0 Then L.Add(wR)
            End If
            Return L
        End Function
        ''' <summary>Wall indexes ordered from the highest wall top down.</summary>
        Public Function WallListFromTopToLowEL() As List(Of Integer)
            Dim L As New List(Of Integer)
            For w As Integer = 0 To GetNumberOfWalls()
                L.Add(w)
            Next
            Return L.OrderByDescending(Function(i) Staging(i).MyWall.Top).ToList()
        End Function
        ''' <summary>The second wall's embedment can be optimised when it is an embedded wall standing in the last stage.</summary>
        Public Function SecondWallCanOptEmbed() As Boolean
            If Staging.Count < 2 Then Return False
            If Staging(1).MyWall.UseRT_Wall Then Return False
            Return BaseWallIsActive(1, GetNumberOfStages())
        End Function
        ''' <summary>A wall that is not inclined stands vertical: its inclination angle is set to zero.</summary>
        Public Sub SetInclinedWallAngles()
            For Each H As MOD_StageHolders.StageHolder In Staging
                If Not H.MyWall.WallIsInclined Then H.MyWall.BetaWall = 0
            Next
        End Sub
        ''' <summary>
        ''' Stores the axis of every wall (top and toe) as global nodes: X along the section, Y the
        ''' elevation, following the wall's inclination BetaWall (degrees from the vertical).
        ''' </summary>
        Public Sub SetGlobalXYcoordinatesForAllWalls(ByRef P3 As MOD_3D_Project.Project3D_Deep)
            For Each H As MOD_StageHolders.StageHolder In Staging
                Dim W As MOD_WallTemplate.WallInstance = H.MyWall
                Dim N1 As New NODE
                Dim N2 As New NODE
                N1.X = W.X : N1.Y = W.Top : N1.Index = 0
                N2.X = W.X + W.L * Math.Tan(W.BetaWall * Math.PI / 180) : N2.Y = W.Top - W.L : N2.Index = 1
                W.GlobalXY = New List(Of NODE) From {N1, N2}
            Next
        End Sub
        ''' <summary>Rounds the elevations and X coordinates of walls, stage surfaces, water levels and supports to nDigits.</summary>
        Public Sub RoundDesignSectionElevations(ByVal nDigits As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            For Each H As MOD_StageHolders.StageHolder In Staging
                H.MyWall.Top = Math.Round(H.MyWall.Top, nDigits)
                H.MyWall.X = Math.Round(H.MyWall.X, nDigits)
                H.MyWall.L = Math.Round(H.MyWall.L, nDigits)
                For Each S As MOD_StageClass.Stage In H.S
                    RoundPoints(S.SurfaceL, nDigits)
                    RoundPoints(S.SurfaceR, nDigits)
                    S.Water.Z = Math.Round(S.Water.Z, nDigits)
                    S.Water.Zexc = Math.Round(S.Water.Zexc, nDigits)
                Next
            Next
            For Each SP As MOD_Supports.Support In Supports
                SP.X = Math.Round(SP.X, nDigits)
                SP.Z = Math.Round(SP.Z, nDigits)
            Next
        End Sub
        Private Shared Sub RoundPoints(ByRef PT() As Dpoint, ByVal nDigits As Integer)
            If PT Is Nothing Then Exit Sub
            For i As Integer = 0 To PT.GetUpperBound(0)
                PT(i).X = Math.Round(PT(i).X, nDigits)
                PT(i).Y = Math.Round(PT(i).Y, nDigits)
            Next
        End Sub
        ''' <summary>
        ''' Widens the model extents so that every stage surface fits and the bottom lies below the
        ''' deepest wall toe (by a quarter of the longest wall, at least 1).
        ''' </summary>
        Public Sub ExamineWallBottomAndModelDimensions(ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim Xmin As Double = ProjectInfo.Left, Xmax As Double = ProjectInfo.Right
            Dim Ymin As Double = Double.MaxValue, Ymax As Double = ProjectInfo.Top
            Dim Lmax As Double = 0
            For Each H As MOD_StageHolders.StageHolder In Staging
                Ymin = Math.Min(Ymin, H.MyWall.Top - H.MyWall.L)
                Ymax = Math.Max(Ymax, H.MyWall.Top)
                Lmax = Math.Max(Lmax, H.MyWall.L)
                For Each S As MOD_StageClass.Stage In H.S
                    For Each PTS As Dpoint() In {S.SurfaceL, S.SurfaceR}
                        If PTS Is Nothing Then Continue For
                        For Each P As Dpoint In PTS
                            Xmin = Math.Min(Xmin, P.X) : Xmax = Math.Max(Xmax, P.X)
                            Ymax = Math.Max(Ymax, P.Y)
                        Next
                    Next
                Next
            Next
            Ymin -= Math.Max(Lmax / 4, 1.0#)
            ProjectInfo.Left = Xmin : ProjectInfo.Right = Xmax
            ProjectInfo.Top = Ymax
            ProjectInfo.Bottom = Math.Min(ProjectInfo.Bottom, Ymin)
            If ProjectInfo.Bottom >= Ymax Then ProjectInfo.Bottom = Ymin
            MyInfo.Left = ProjectInfo.Left : MyInfo.Right = ProjectInfo.Right
            MyInfo.Top = ProjectInfo.Top : MyInfo.Bottom = ProjectInfo.Bottom
            GlobalXY.Xmin = ProjectInfo.Left : GlobalXY.Xmax = ProjectInfo.Right
            GlobalXY.Ymin = ProjectInfo.Bottom : GlobalXY.Ymax = ProjectInfo.Top
        End Sub
        ''' <summary>
        ''' In stage 0 the ground between two walls must be one line seen from both: the right
        ''' surface of each wall the same as the left surface of the next. True (with a line per
        ''' pair in Msg) when it is not.
        ''' </summary>
        Public Function ExamineSameSurfaceZeroStage(ByRef Msg As String) As Boolean
            Dim Found As Boolean = False
            For w As Integer = 1 To GetNumberOfWalls()
                If Not SamePoints(Staging(w - 1).S(0).SurfaceR, Staging(w).S(0).SurfaceL) Then
                    Msg &= "Stage 0: the ground between wall " & (w - 1) & " and wall " & w & " differs between the two walls." & vbCrLf
                    Found = True
                End If
            Next
            Return Found
        End Function
        Private Shared Function SamePoints(ByRef P1() As Dpoint, ByRef P2() As Dpoint) As Boolean
            If P1 Is Nothing OrElse P2 Is Nothing Then Return P1 Is P2
            If P1.Length <> P2.Length Then Return False
            For i As Integer = 0 To P1.GetUpperBound(0)
                If Math.Abs(P1(i).X - P2(i).X) > 0.000001 OrElse Math.Abs(P1(i).Y - P2(i).Y) > 0.000001 Then Return False
            Next
            Return True
        End Function
        ''' <summary>Names the stages "Stage n" (n its index) where a name is missing, on every wall.</summary>
        Public Sub ExamineStageNames()
            For Each H As MOD_StageHolders.StageHolder In Staging
                For n As Integer = 0 To H.S.Count - 1
                    If String.IsNullOrWhiteSpace(H.S(n).Name) Then H.S(n).Name = "Stage " & n
                Next
            Next
            For w As Integer = 1 To GetNumberOfWalls()
                For n As Integer = 0 To Math.Min(Staging(w).S.Count, Staging(0).S.Count) - 1
                    Staging(w).S(n).Name = Staging(0).S(n).Name
                Next
            Next
        End Sub
        ''' <summary>
        ''' A stage with a custom water surface needs at least two points on it; such stages fall
        ''' back to level water and are named in ErrMsg.
        ''' </summary>
        Public Sub ExamineCustomSurfaceWaterSettings(ByRef ErrMsg As String)
            For w As Integer = 0 To GetNumberOfWalls()
                For n As Integer = 0 To Staging(w).S.Count - 1
                    Dim GW As MODwater.GroundWaterStageData = Staging(w).S(n).Water
                    If GW.UseCustomSurface Then
                        If GW.CustomSurface Is Nothing OrElse GW.CustomSurface.PT Is Nothing OrElse GW.CustomSurface.PT.Length < 2 Then
                            GW.UseCustomSurface = False
                            ErrMsg &= "Wall " & w & ", stage " & n & ": custom water surface has fewer than two points; level water is used." & vbCrLf
                        End If
                    End If
                Next
            Next
        End Sub
        ''' <summary>
        ''' The section in plan: wall 0 stands at plan point (MyWall.X, MyWall.Y) and the section's
        ''' X axis runs at AngleFromY degrees (from the plan X axis, the wall being perpendicular
        ''' to it), so a section X coordinate x lies at plan point wall + (x - MyWall.X)·direction.
        ''' </summary>
        Public Sub PlanPointAtX(ByVal x As Double, ByRef PX As Double, ByRef PY As Double)
            Dim A As Double = AngleFromY * Math.PI / 180
            PX = Staging(0).MyWall.X + (x - Staging(0).MyWall.X) * Math.Cos(A)
            PY = Staging(0).MyWall.Y + (x - Staging(0).MyWall.X) * Math.Sin(A)
        End Sub
        ''' <summary>Section X coordinate of the plan point (X, Y) projected on the section's X axis.</summary>
        Public Function GetProjectedXCoordinateToDSlocalXaxis(ByVal X As Double, ByVal Y As Double) As Double
            Dim A As Double = AngleFromY * Math.PI / 180
            Dim W As MOD_WallTemplate.WallInstance = Staging(0).MyWall
            Return W.X + (X - W.X) * Math.Cos(A) + (Y - W.Y) * Math.Sin(A)
        End Function
        ''' <summary>
        ''' True when the plan polyline LnodeList crosses the section's plan line (between the
        ''' model's left and right limits); NodeOut is the first crossing point.
        ''' </summary>
        Public Function IntersectsLinePath(ByRef LnodeList As List(Of MOD_RC_Slab.Node3D), ByRef NodeOut As MOD_RC_Slab.Node3D) As Boolean
            If LnodeList Is Nothing OrElse LnodeList.Count < 2 Then Return False
            Dim x1, y1, x2, y2 As Double
            PlanPointAtX(ProjectInfo.Left, x1, y1)
            PlanPointAtX(ProjectInfo.Right, x2, y2)
            For j As Integer = 0 To LnodeList.Count - 2
                Dim x3 As Double = LnodeList(j).X, y3 As Double = LnodeList(j).Y, x4 As Double = LnodeList(j + 1).X, y4 As Double = LnodeList(j + 1).Y
                Dim d As Double = (x2 - x1) * (y4 - y3) - (y2 - y1) * (x4 - x3)
                If Math.Abs(d) < 0.000000001 Then Continue For
                Dim t As Double = ((x3 - x1) * (y4 - y3) - (y3 - y1) * (x4 - x3)) / d
                Dim u As Double = ((x3 - x1) * (y2 - y1) - (y3 - y1) * (x2 - x1)) / d
                If t >= 0 AndAlso t <= 1 AndAlso u >= 0 AndAlso u <= 1 Then
                    NodeOut.X = x1 + t * (x2 - x1)
                    NodeOut.Y = y1 + t * (y2 - y1)
                    NodeOut.Z = LnodeList(j).Z + u * (LnodeList(j + 1).Z - LnodeList(j).Z)
                    Return True
                End If
            Next
            Return False
        End Function

        '================ soils
        ''' <summary>
        ''' The boring that applies at X: with custom layer lines an equivalent boring is built from
        ''' them at X, otherwise the section's boring.
        ''' </summary>
        Public Function BoringAtX(ByVal X As Double, ByVal MyN As Integer, ByRef MySoils() As MODsoils.Soil, ByRef Borings As List(Of MOD_BoringClass.Boring), ByRef P3 As MOD_3D_Project.Project3D_Deep) As MOD_BoringClass.Boring
            If UseCustomLineMode AndAlso LayerLines.Count > 0 Then
                Dim B As MOD_BoringClass.Boring = Nothing
                LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, Me, B, MySoils, P3)
                If B IsNot Nothing Then Return B
            End If
            Return Borings(Math.Max(0, Math.Min(BoringIndex, Borings.Count - 1)))
        End Function
        ''' <summary>Wall whose stage data applies at X in stage MyN: the first wall at X, else the nearest wall to the left of X.</summary>
        Private Function WallIndexForX(ByVal X As Double, ByVal MyN As Integer) As Integer
            Dim L As List(Of Integer) = ListOfWallsAtX(X, MyN)
            If L.Count > 0 Then Return L(0)
            Dim T As Integer = 0
            For w As Integer = 0 To GetNumberOfWalls()
                If Staging(w).MyWall.X <= X Then T = w
            Next
            Return T
        End Function
        ''' <summary>The soil at (X, Z) in stage MyN, with the code factors of tempUserCode when OptApplyCode.</summary>
        Public Function SoilAt_XYZ_DS(ByVal MyN As Integer, ByVal X As Double, ByVal Z As Double, ByRef MySoils() As MODsoils.Soil, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                      ByVal OptApplyCode As Boolean, Optional ByRef LayerIndex As Integer = 0, Optional ByRef Windex As Integer = 0,
                                      Optional ByRef Slabs() As ConcreteSection = Nothing, Optional ByRef Borings As List(Of MOD_BoringClass.Boring) = Nothing,
                                      Optional ByRef P3 As MOD_3D_Project.Project3D_Deep = Nothing) As MODsoils.Soil
            If P3 Is Nothing Then P3 = MOD_3D_Project.Project3D
            If Borings Is Nothing Then Borings = P3.Borings
            If Slabs Is Nothing Then Slabs = P3.Slabs
            Windex = WallIndexForX(X, MyN)
            Dim MyB As MOD_BoringClass.Boring = BoringAtX(X, MyN, MySoils, Borings, P3)
            Return ModMain.SoilAt_XYZ(MyN, X, Z, Staging(Windex).S(MyN), MyB, Staging(Windex).MyWall, MySoils, tempUserCode, OptApplyCode, Me, Nothing, Nothing, Nothing, Slabs, P3)
        End Function
        ''' <summary>
        ''' Vertical stress at (X, Z) in stage MyN under the ground, water and (optionally) field
        ''' surcharges and slabs, less the pore pressure below the water level at X.
        ''' </summary>
        Public Function SVE_DS(ByVal MyN As Integer, ByVal X As Double, ByVal Z As Double, ByRef MyB As MOD_BoringClass.Boring, ByVal OptAddWaterAboveGround As Boolean,
                               ByRef MySoils() As MODsoils.Soil, ByRef DS As DesignSection, ByVal OptIncludeSurcharge As Boolean, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                               ByVal OptIncludeSlabs As Boolean, ByRef Slabs() As ConcreteSection, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            Dim ELW As Double = MODwater.Water_EL(MyN, X, Me)
            Dim U As Double = Math.Max(0.0#, ELW - Z) * Staging(0).Water.g * ProjectInfo.ConvG
            Return SVE(Slabs, MyN, X, Z, ELW, U, MyB, OptAddWaterAboveGround, ProjectInfo.UnitSystem, MySoils, DS, OptIncludeSurcharge, UseCustomLineMode, tempUserCode, OptIncludeSlabs, P3)
        End Function
        ''' <summary>At-rest coefficient at (X, Z): Ko of the soil there, raised by the layer's overconsolidation.</summary>
        Public Function Ko_AtXYZ(ByVal MyN As Integer, ByVal X As Double, ByVal Z As Double, ByRef Borings As List(Of MOD_BoringClass.Boring), ByRef MySoils() As MODsoils.Soil, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            Dim MyB As MOD_BoringClass.Boring = BoringAtX(X, MyN, MySoils, Borings, P3)
            Dim iSoil As Integer = ModMain.SoilIndexAt_XYZ(MyN, X, Z, MyB, Me, UseCustomLineMode, MySoils, P3)
            Dim OCR As Double = 1.0#
            Dim iL As Integer = MyB.LayerIndexAtEL(Z)
            If iL >= 0 AndAlso iL < MyB.MyLayers.Count Then OCR = Math.Max(1.0#, MyB.MyLayers(iL).OCR)
            Return MODsoils.Ko_nOCR(MySoils(iSoil), OCR)
        End Function
        ''' <summary>
        ''' Applies the design approach of stage 0's soil code to the soils: tan(phi), c and Su are
        ''' divided by the code's factors for soils that take part in the variation.
        ''' </summary>
        Public Sub AdjustSoilsForDesignApproach(ByRef MySoils() As MODsoils.Soil)
            Dim ST As MOD_StageClass.Stage = Staging(0).S(0)
            If Not ST.SoilCode_Use OrElse MOD_SoilCodes.SoilCodes Is Nothing Then Exit Sub
            Dim C As MOD_SoilCodes.SoilCodeCase = MOD_SoilCodes.SoilCodes(ST.SoilCode_Index).S(ST.SoilCode_Case)
            For i As Integer = 0 To MySoils.GetUpperBound(0)
                Dim S As MODsoils.Soil = MySoils(i)
                If S Is Nothing OrElse Not S.UseInVariation Then Continue For
                If C.F_Fr > 0 Then S.FR = Math.Atan(Math.Tan(S.FR * Math.PI / 180) / C.F_Fr) * 180 / Math.PI
                If C.F_C > 0 Then S.C = S.C / C.F_C
                If C.F_Su > 0 Then S.Su = S.Su / C.F_Su
            Next
        End Sub
        ''' <summary>Gives every soil zone as many stage entries as the section has stages.</summary>
        Public Sub SetSoilZoneSettings()
            For Each Z As MOD_SoilZone.SoilZone In SoilZones
                While Z.IsActive.Count - 1 < GetNumberOfStages()
                    Z.AddStage()
                End While
            Next
        End Sub
        ''' <summary>
        ''' End-bearing resistance of every wall's toe from stage MyN on (Stage.Toe_TipResist, per
        ''' unit length of wall): the soil at the toe gives q = 9·Su when undrained, else
        ''' q = σv'·Nq + c·Nc with Nq = e^(π·tanφ)·tan²(45° + φ/2) and Nc = (Nq − 1)·cotφ, acting on
        ''' the wall section's width.
        ''' </summary>
        Public Sub CalculateTipResistances(ByVal MyN As Integer, ByRef MySoils() As MODsoils.Soil, ByRef MyB As MOD_BoringClass.Boring, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim Code As New MOD_SoilCodes.General_SoilCode
            ReDim Code.S(0)
            For iw As Integer = 0 To GetNumberOfWalls()
                Dim WI As MOD_WallTemplate.WallInstance = Staging(iw).MyWall
                Dim Xt As Double = WI.X + WI.W() / 2
                Dim Zt As Double = WI.Top - WI.L
                Dim Width As Double = WI.W()
                For n As Integer = Math.Max(0, MyN) To GetNumberOfStages()
                    Dim S As MOD_StageClass.Stage = Staging(iw).S(n)
                    S.Toe_TipResist = 0
                    If Not BaseWallIsActive(iw, n) Then Continue For
                    Return_TempUserCode(n, Return_CurrentUserSoilCode(), Code)
                    Dim iSoil As Integer = ModMain.SoilIndexAt_XYZ(n, Xt, Zt - 0.01, MyB, Me, UseCustomLineMode, MySoils, P3)
                    Dim SL As MODsoils.Soil = MySoils(iSoil)
                    Dim q As Double
                    If SL.IsUndrained Then
                        q = 9 * SL.Su
                    Else
                        Dim phi As Double = SL.FR * Math.PI / 180
                        Dim Nq As Double = Math.Exp(Math.PI * Math.Tan(phi)) * Math.Tan(Math.PI / 4 + phi / 2) ^ 2
                        Dim Nc As Double = 5.14
                        If phi > 0.000001 Then Nc = (Nq - 1) / Math.Tan(phi)
                        Dim SV As Double = SVE_DS(n, Xt, Zt, MyB, True, MySoils, Me, True, Code, False, P3.Slabs, P3)
                        q = SV * Nq + SL.C * Nc
                    End If
                    S.Toe_TipResist = q * Width
                Next
            Next
        End Sub

        '================ codes
        ''' <summary>
        ''' Puts in tempUserCode.S(0) the soil code case that applies in stage MyN: with multiple
        ''' codes user code CodeIndex (case 0), with a stage code its chosen case, otherwise the
        ''' first built-in code (no factors).
        ''' </summary>
        Public Sub Return_TempUserCode(ByVal MyN As Integer, ByVal CodeIndex As Integer, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode)
            Dim ST As MOD_StageClass.Stage = Staging(0).S(Math.Max(0, Math.Min(MyN, GetNumberOfStages())))
            If tempUserCode.S Is Nothing Then ReDim tempUserCode.S(0)
            If ST.UseMultipleCodes AndAlso MOD_SoilCodes.UserSoilCodes IsNot Nothing AndAlso CodeIndex >= 0 AndAlso CodeIndex <= MOD_SoilCodes.UserSoilCodes.GetUpperBound(0) Then
                tempUserCode.Name = MOD_SoilCodes.UserSoilCodes(CodeIndex).Name
                tempUserCode.S(0) = MOD_SoilCodes.UserSoilCodes(CodeIndex).S(0)
            ElseIf ST.SoilCode_Use Then
                tempUserCode.Name = MOD_SoilCodes.SoilCodes(ST.SoilCode_Index).Name
                tempUserCode.S(0) = MOD_SoilCodes.SoilCodes(ST.SoilCode_Index).S(ST.SoilCode_Case)
            Else
                tempUserCode.Name = MOD_SoilCodes.SoilCodes(0).Name
                tempUserCode.S(0) = MOD_SoilCodes.SoilCodes(0).S(0)
            End If
        End Sub
        ''' <summary>Return_TempUserCode for the user code in use (Return_CurrentUserSoilCode).</summary>
        Public Sub Return_TempUserCode(ByVal MyN As Integer, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode)
            Return_TempUserCode(MyN, Return_CurrentUserSoilCode(), tempUserCode)
        End Sub
        ''' <summary>The user code in use: the first code selected for multiple codes in stage 0, else 0.</summary>
        Public Function Return_CurrentUserSoilCode() As Integer
            Dim ST As MOD_StageClass.Stage = Staging(0).S(0)
            If ST.UseMultipleCodes AndAlso ST.Mult_Codes IsNot Nothing Then
                For i As Integer = 0 To ST.Mult_Codes.GetUpperBound(0)
                    If ST.Mult_Codes(i) Then Return i
                Next
            End If
            Return 0
        End Function
        Public Function Return_UserCodeIndex() As Integer
            Return Return_CurrentUserSoilCode()
        End Function
        ''' <summary>
        ''' Selects for every stage of every wall the code to analyse with: with SelectionType 6
        ''' the user codes marked in Mult_Codes, otherwise code CodeIndex case CaseIndex. IncludeSoil
        ''' applies the code's soil factors, IncludeWall its wall factor of safety.
        ''' </summary>
        Public Sub AnalisysCodeSelection(ByVal CodeIndex As Integer, ByVal CaseIndex As Integer, ByVal SelectionType As Integer, ByRef IncludeSoil As Boolean, ByRef IncludeWall As Boolean)
            For Each H As MOD_StageHolders.StageHolder In Staging
                For Each S As MOD_StageClass.Stage In H.S
                    S.UseMultipleCodes = (SelectionType = 6)
                    S.SoilCode_Use = IncludeSoil
                    S.SoilCode_Index = CodeIndex
                    S.SoilCode_Case = CaseIndex
                    S.UseWallFS = IncludeWall
                Next
            Next
        End Sub
        Private Shared Function UpperBoundOf(ByVal L As Object) As Integer
            If L Is Nothing Then Return -1
            If TypeOf L Is Array Then Return DirectCast(L, Array).GetUpperBound(0)
            Return L.Count - 1
        End Function
        Private Shared Function InRange(ByVal i As Integer, ByVal L As Object) As Integer
            Dim UB As Integer = UpperBoundOf(L)
            If i < 0 OrElse i > UB Then Return 0
            Return i
        End Function
        ''' <summary>Code indexes that point past the code tables fall back to the first code.</summary>
        Public Sub ExamineCodeCompatibility()
            ConcCodeIndex = InRange(ConcCodeIndex, ConcreteCodes)
            MySupportConcCodeULT = InRange(MySupportConcCodeULT, ConcreteCodes)
            MySupportConcCodeALL = InRange(MySupportConcCodeALL, ConcreteCodes)
            MySteelCode = InRange(MySteelCode, SteelCodes)
            SteelCodeIndex = InRange(SteelCodeIndex, SteelCodes)
            MySupportSteelCodeULT = InRange(MySupportSteelCodeULT, SteelCodes)
            MySupportSteelCodeALL = InRange(MySupportSteelCodeALL, SteelCodes)
            TimberCodeIndex = InRange(TimberCodeIndex, TimberCodes)
        End Sub
        ''' <summary>
        ''' The concrete code for the walls: the support service (allowable) concrete code when the
        ''' soil code case in use is a service case, else CodeIndex.
        ''' </summary>
        Public Function ExamineIfServiceConcreteCodeCanBeApplied(ByVal CodeIndex As Integer, ByVal UserCodeIndex As Integer) As Integer
            Dim C As New MOD_SoilCodes.General_SoilCode
            ReDim C.S(0)
            Return_TempUserCode(0, UserCodeIndex, C)
            If C.S(0).IsService Then Return MySupportConcCodeALL
            Return CodeIndex
        End Function
        ''' <summary>
        ''' True when the section goes beyond what the limited version analyses: one wall with the
        ''' limit-equilibrium (conventional) analysis, no soil-spring or finite element analysis and
        ''' no automatic redesign. NZS receives one line per reason.
        ''' </summary>
        Public Function ExamineLimitedVersion(ByRef NZS As String) As Boolean
            Dim Reasons As New List(Of String)
            If GetNumberOfWalls() > 0 Then Reasons.Add("Limited version does not allow more than one wall.")
            If UseSprings Then Reasons.Add("Limited version does not allow soil-spring analysis.")
            If UseFE Then Reasons.Add("Limited version does not allow finite element analysis.")
            If Auto_Redesign_Wall OrElse Auto_Redesign_Supports OrElse DEEP_RED.Use_Toe_FS Then Reasons.Add("Limited version does not allow automatic redesign.")
            For Each R As String In Reasons
                NZS &= R & vbCrLf
            Next
            Return Reasons.Count > 0
        End Function

        '================ supports
        ''' <summary>
        ''' Indexes of the supports that start or end on wall Windex; with OptOnlyActive only those
        ''' active in stage MyN; with OptSortByElevation ordered from the highest down.
        ''' </summary>
        Public Function ListOfSupportsAtWall(ByVal Windex As Integer, ByVal MyN As Integer, ByVal OptOnlyActive As Boolean, ByVal OptSortByElevation As Boolean) As List(Of Integer)
            Dim L As New List(Of Integer)
            For i As Integer = 0 To Supports.Count - 1
                Dim SP As MOD_Supports.Support = Supports(i)
                If SP.WallIndex <> Windex AndAlso SP.WallIndexEnd <> Windex Then Continue For
                If OptOnlyActive AndAlso Not SupportActive(SP, MyN) Then Continue For
                L.Add(i)
            Next
            If OptSortByElevation Then L.Sort(New Comparison(Of Integer)(Function(a As Integer, b As Integer) CDbl(Supports(b).Z).CompareTo(CDbl(Supports(a).Z))))
            Return L
        End Function
        Public Function ListOfSupportsAtWallWithoutStages(ByVal Windex As Integer, ByVal OptSortByElevation As Boolean) As List(Of Integer)
            Return ListOfSupportsAtWall(Windex, 0, False, OptSortByElevation)
        End Function
        Private Shared Function SupportActive(ByRef SP As MOD_Supports.Support, ByVal MyN As Integer) As Boolean
            If SP.IsActive Is Nothing OrElse MyN < 0 OrElse MyN > SP.IsActive.GetUpperBound(0) Then Return False
            Return SP.IsActive(MyN)
        End Function
        ''' <summary>First stage in which SP is active (its installation stage), or -1.</summary>
        Public Function GetSupportFirstStage(ByRef SP As MOD_Supports.Support) As Integer
            If SP.IsActive Is Nothing Then Return -1
            For n As Integer = 0 To SP.IsActive.GetUpperBound(0)
                If SP.IsActive(n) Then Return n
            Next
            Return -1
        End Function
        ''' <summary>Activates or removes the listed supports from stage FromStage to the last stage.</summary>
        Public Sub DeactivateActivateSupportList(ByRef iSUP As List(Of Integer), ByVal FromStage As Integer, ByVal Activate As Boolean)
            For Each i As Integer In iSUP
                If i < 0 OrElse i >= Supports.Count Then Continue For
                Dim SP As MOD_Supports.Support = Supports(i)
                If SP.IsActive Is Nothing Then Continue For
                For n As Integer = Math.Max(0, FromStage) To SP.IsActive.GetUpperBound(0)
                    SP.IsActive(n) = Activate
                Next
            Next
        End Sub
        Private Function PerSpacing(ByVal V As Double, ByVal S As Double, ByVal OptPerUnitLength As Boolean) As Double
            If OptPerUnitLength AndAlso S > 0 Then Return V / S
            Return V
        End Function
        ''' <summary>Axial stiffness E·A of the tieback's free length (per unit length of wall when asked).</summary>
        Public Function GetTiebackEA(ByRef SP As MOD_Supports.Support, ByVal OptPerUnitLength As Boolean, ByRef Tiebacks() As Tieback, ByRef RebarSteel() As StructuralMaterial) As Double
            Dim TB As Tieback = Tiebacks(Math.Min(SP.Index, Tiebacks.GetUpperBound(0)))
            Dim E As Double = RebarSteel(TB.RebarMatIndex).E
            Return PerSpacing(TB.Afree * E * ProjectInfo.ConvFY, SP.S, OptPerUnitLength)
        End Function
        ''' <summary>Grout diameter (Dfix) and axial stiffness of the grout body of the tieback's bond length.</summary>
        Public Sub GetTiebackEAgrout(ByRef SP As MOD_Supports.Support, ByRef GroutD As Double, ByRef EAgrout As Double, ByVal OptPerUnitLength As Boolean, ByRef Tiebacks() As Tieback, ByRef Concrete() As StructuralMaterial)
            Dim TB As Tieback = Tiebacks(Math.Min(SP.Index, Tiebacks.GetUpperBound(0)))
            GroutD = TB.Dfix * ProjectInfo.ConvDX
            EAgrout = PerSpacing(Math.PI * GroutD * GroutD / 4 * Concrete(0).E * ProjectInfo.ConvE, SP.S, OptPerUnitLength)
        End Sub
        ''' <summary>Axial stiffness E·A of a strut or raker section (two members when doubled).</summary>
        Public Function GetStrutRakerEA(ByRef SP As MOD_Supports.Support, ByVal OptPerUnitLength As Boolean, ByRef Struts() As Strut, ByRef Steel() As StructuralMaterial) As Double
            Dim ST As Strut = Struts(Math.Min(SP.Index, Struts.GetUpperBound(0)))
            Dim A As Double = ST.BM.A
            If ST.IsDoubleMember Then A = 2 * A
            Return PerSpacing(A * Steel(ST.SteelMatIndex).E * ProjectInfo.ConvFY, SP.S, OptPerUnitLength)
        End Function
        ''' <summary>Bending stiffness E·I (strong axis) of a strut or raker section.</summary>
        Public Function GetStrutRakerEI(ByRef SP As MOD_Supports.Support, ByVal OptPerUnitLength As Boolean, ByRef Struts() As Strut, ByRef Steel() As StructuralMaterial) As Double
            Dim ST As Strut = Struts(Math.Min(SP.Index, Struts.GetUpperBound(0)))
            Dim I As Double = ST.BM.Ixx
            If ST.IsDoubleMember Then I = 2 * I
            Return PerSpacing(I * Steel(ST.SteelMatIndex).E * ProjectInfo.ConvFY, SP.S, OptPerUnitLength)
        End Function
        ''' <summary>Axial stiffness of a soil nail bar (the first tieback section's bar).</summary>
        Public Function GetSoilNailEA(ByRef SN As MOD_SlopeStabl.SoilNail, ByVal OptPerUnitLength As Boolean, ByRef Tiebacks() As Tieback, ByRef RebarSteel() As StructuralMaterial) As Double
            Dim TB As Tieback = Tiebacks(0)
            Return PerSpacing(TB.Afree * RebarSteel(TB.RebarMatIndex).E * ProjectInfo.ConvFY, SN.S, OptPerUnitLength)
        End Function
        ''' <summary>Grout diameter and grout axial stiffness of a soil nail.</summary>
        Public Sub GetsoilnailEAgrout(ByRef SN As MOD_SlopeStabl.SoilNail, ByRef GroutD As Double, ByRef EAgrout As Double, ByVal OptPerUnitLength As Boolean, ByRef Tiebacks() As Tieback, ByRef Concrete() As StructuralMaterial)
            Dim TB As Tieback = Tiebacks(0)
            GroutD = TB.Dfix * ProjectInfo.ConvDX
            EAgrout = PerSpacing(Math.PI * GroutD * GroutD / 4 * Concrete(0).E * ProjectInfo.ConvE, SN.S, OptPerUnitLength)
        End Sub
        ''' <summary>
        ''' Lengthens the tiebacks whose free length does not reach beyond the active wedge (see
        ''' MinLengthTiebackSupports). Method 0 takes the wedge at 45 + phi/2 from horizontal,
        ''' method 1 at 60 degrees; a negative method leaves the lengths as they are.
        ''' </summary>
        Public Sub AutoSizeTiebackSupports(ByRef MySoils() As MODsoils.Soil, ByRef MyB As MOD_BoringClass.Boring, ByVal Method As Integer, ByVal UseCustomLineMode As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If Method < 0 Then Exit Sub
            Dim Lmin() As Double = Nothing
            MinFreeLengths(MySoils, MyB, Lmin, Method)
            For i As Integer = 0 To Supports.Count - 1
                If Lmin(i) > Supports(i).Lfree Then Supports(i).Lfree = Math.Ceiling(Lmin(i) * 100) / 100
            Next
        End Sub
        ''' <summary>
        ''' Minimum free length of every tieback (0 for other supports): the length along the
        ''' tieback from its head to the active wedge line rising from the final excavation level
        ''' at the wall at 45 + phi/2 from horizontal, phi being that of the soil at the head.
        ''' </summary>
        Public Sub MinLengthTiebackSupports(ByRef MySoils() As MODsoils.Soil, ByRef MyB As MOD_BoringClass.Boring, ByRef Lmin() As Double, ByVal UseCustomLineMode As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            MinFreeLengths(MySoils, MyB, Lmin, 0)
        End Sub
        Private Sub MinFreeLengths(ByRef MySoils() As MODsoils.Soil, ByRef MyB As MOD_BoringClass.Boring, ByRef Lmin() As Double, ByVal Method As Integer)
            ReDim Lmin(Math.Max(0, Supports.Count - 1))
            For i As Integer = 0 To Supports.Count - 1
                Dim SP As MOD_Supports.Support = Supports(i)
                If SP.Type <> MOD_Supports.SupportTYPE.TIEBACK Then Continue For
                Dim w As Integer = Math.Max(0, Math.Min(SP.WallIndex, GetNumberOfWalls()))
                Dim H As Double = SP.Z - GetExcavationLevel(w, GetNumberOfStages())
                If H <= 0 Then Continue For
                Dim Beta As Double = 60.0#
                If Method = 0 Then
                    Dim iL As Integer = MyB.LayerIndexAtEL(SP.Z)
                    Beta = 45.0#
                    If iL >= 0 AndAlso iL < MyB.MyLayers.Count Then Beta = 45 + MySoils(MyB.MyLayers(iL).LayerIndx).FR / 2
                End If
                ' The wedge line is at horizontal distance H / tan(Beta) from the wall at the head's
                ' level and comes closer by tan(a) / tan(Beta) per unit of horizontal run along a
                ' tieback inclined a below horizontal.
                Dim t As Double = Math.Tan(Beta * Math.PI / 180)
                Dim a As Double = SP.Angle * Math.PI / 180
                Dim Xrun As Double = (H / t) / (1 + Math.Tan(a) / t)
                Lmin(i) = Xrun / Math.Cos(a)
            Next
        End Sub
        ''' <summary>Wale supports act over one unit of wall: their spacing is set to 1.</summary>
        Public Sub SetWaleSupportSpacingToOne()
            For Each SP As MOD_Supports.Support In Supports
                If SP.Type = MOD_Supports.SupportTYPE.WALE Then SP.S = 1.0#
            Next
        End Sub
        ''' <summary>Connections of support elements to supports that no longer exist are cleared.</summary>
        Public Sub SupportElementConsistencyCheck()
            For Each SE As SupportElement In SupportElements
                If Not TagExists(SE.ConnectStartItemTag) Then SE.ConnectStartItemTag = ""
                If Not TagExists(SE.ConnectEndItemTag) Then SE.ConnectEndItemTag = ""
            Next
        End Sub
        Private Function TagExists(ByVal Tag As String) As Boolean
            Select Case DesignSectionTagManager.ItemTypeFromTag(Tag)
                Case ItemTypes.None : Return String.IsNullOrEmpty(Tag)
                Case ItemTypes.Support : Return TagManager.ReturnSupportFromTag(Me, Tag) IsNot Nothing
                Case ItemTypes.SupportElement : Return TagManager.ReturnSupportElementFromTag(Me, Tag) IsNot Nothing
                Case ItemTypes.Tunnel : Return TagManager.ReturnTunnelInstanceFromTag(Me, Tag) IsNot Nothing
                Case Else : Return True
            End Select
        End Function

        '================ loads
        ''' <summary>
        ''' Adds a line load on the wall at (X, Z), with vertical load Pz and horizontal load Px,
        ''' active from stage MyN on (inactive and unloaded before).
        ''' </summary>
        Public Sub AddNewWallLineLoad(ByVal X As Double, ByVal Z As Double, ByVal Pz As Double, ByVal Px As Double, ByVal MyN As Integer)
            Dim NS As Integer = GetNumberOfStages()
            Dim LL As New MOD_LineLoads.LineLoad
            LL.X = X
            Dim Walls As List(Of Integer) = ListOfWallsAtX(X, -1)
            If Walls.Count > 0 Then LL.WallIndex = Walls(0) Else LL.WallIndex = WallIndexForX(X, 0)
            LL.IsOnWall = True
            LL.IsSurface = False
            RedimLineLoad(LL, NS)
            For n As Integer = 0 To NS
                LL.IsActive(n) = (n >= MyN)
                LL.Z(n) = Z
                If n >= MyN Then LL.Px(n) = Px : LL.Pz(n) = Pz Else LL.Px(n) = 0 : LL.Pz(n) = 0
            Next
            LL.Name = "Line load " & (LineLoads.Count + 1)
            LineLoads.Add(LL)
        End Sub
        ''' <summary>True when footing F lies within the section's plan extent (between its left and right limits).</summary>
        Public Function FootingIsApplicableToDS(ByRef F As Footing) As Boolean
            Dim x As Double = GetProjectedXCoordinateToDSlocalXaxis(F.X, F.Y)
            Return x >= ProjectInfo.Left AndAlso x <= ProjectInfo.Right
        End Function
        ''' <summary>Removes the support elements connected to the tunnel instance Tag.</summary>
        Public Sub RemoveItemsConnectedToTunnelInstance(ByVal Tag As String)
            For i As Integer = SupportElements.Count - 1 To 0 Step -1
                If SupportElements(i).ConnectStartItemTag = Tag OrElse SupportElements(i).ConnectEndItemTag = Tag Then SupportElements.RemoveAt(i)
            Next
        End Sub

        '================ preparation before a calculation
        ''' <summary>With no analysis method selected, the limit-equilibrium (conventional) analysis is used.</summary>
        Public Sub ApplyOnlyLEM()
            If Not UseConventional AndAlso Not UseSprings AndAlso Not UseFE Then UseConventional = True
        End Sub
        ''' <summary>Passes each wall's position, dimensions and spacings (total, active, passive, water: those of its wall section) to its results.</summary>
        Public Sub PassWallInstanceToResultsAllWalls(ByRef P3 As MOD_3D_Project.Project3D_Deep)
            For Each H As MOD_StageHolders.StageHolder In Staging
                H.Wres.x = H.MyWall.X
                H.Wres.y = H.MyWall.Y
                H.Wres.Top = H.MyWall.Top
                H.Wres.L = H.MyWall.L
                H.Wres.S = H.MyWall.S()
                Dim WS As MOD_Walls.Wall = P3.WallSections(InRange(H.MyWall.MyWallIndex, P3.WallSections))
                H.Wres.Sact = WS.Sact : H.Wres.Spass = WS.Spass : H.Wres.Swater = WS.Swater
            Next
        End Sub
        Public Sub ResetOtherResults()
            Results = New MOD_OtherResults.OtherDeepEXresults
        End Sub
        ''' <summary>The dead-man interaction factors of wall 0's stages apply to the other walls too.</summary>
        Public Sub PassDeadmanImpactFactorsToBothWalls()
            For w As Integer = 1 To GetNumberOfWalls()
                For n As Integer = 0 To Math.Min(Staging(w).S.Count, Staging(0).S.Count) - 1
                    Staging(w).S(n).DeadManInteractionFactor = Staging(0).S(n).DeadManInteractionFactor
                Next
            Next
        End Sub
        ''' <summary>A wall that uses a gravity (RT) wall takes the type of its gravity wall section.</summary>
        Public Sub PassRTwallTypeFromSections(ByRef P3 As MOD_3D_Project.Project3D_Deep)
            For Each H As MOD_StageHolders.StageHolder In Staging
                If H.MyWall.UseRT_Wall AndAlso H.MyWall.MyRT_WallIndex >= 0 AndAlso H.MyWall.MyRT_WallIndex < P3.RT_WallSections.Count Then
                    H.RT_Wal.Type = P3.RT_WallSections(H.MyWall.MyRT_WallIndex).Type
                    H.RT_Wal.GeneralType = P3.RT_WallSections(H.MyWall.MyRT_WallIndex).GeneralType
                End If
            Next
        End Sub
        ''' <summary>
        ''' The wall sections used by the section's walls and wall elements take the properties of
        ''' their materials: concrete strength, tensile strength, modulus and unit weight from
        ''' Concrete(ConcMatIndex), rebar yield from RebarSteel(ConcSteelIndex), steel yield, modulus
        ''' and unit weight from Steel(SteelMatIndex). Indexes past the tables fall back to the
        ''' first entry.
        ''' </summary>
        Public Sub PassToDS_WallSec_Mat(ByRef Steel() As StructuralMaterial, ByRef RebarSteel() As StructuralMaterial, ByRef Concrete() As StructuralMaterial, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim Used As New List(Of Integer)
            For Each H As MOD_StageHolders.StageHolder In Staging
                H.MyWall.MyWallIndex = InRange(H.MyWall.MyWallIndex, P3.WallSections)
                If Not Used.Contains(H.MyWall.MyWallIndex) Then Used.Add(H.MyWall.MyWallIndex)
            Next
            For Each WE As MOD_WallElements.WallElement In WallElements
                If WE.WallProperty Is Nothing Then Continue For
                For k As Integer = 0 To WE.WallProperty.GetUpperBound(0)
                    WE.WallProperty(k) = InRange(WE.WallProperty(k), P3.WallSections)
                    If Not Used.Contains(WE.WallProperty(k)) Then Used.Add(WE.WallProperty(k))
                Next
            Next
            For Each i As Integer In Used
                Dim WS As MOD_Walls.Wall = P3.WallSections(i)
                If Concrete IsNot Nothing AndAlso Concrete.Length > 0 Then
                    WS.ConcMatIndex = InRange(WS.ConcMatIndex, Concrete)
                    Dim C As StructuralMaterial = Concrete(WS.ConcMatIndex)
                    WS.Fc = C.Fc
                    WS.FcTP = C.Fctp
                    WS.Econc = C.E
                    WS.gConc = C.g
                End If
                If RebarSteel IsNot Nothing AndAlso RebarSteel.Length > 0 Then
                    WS.ConcSteelIndex = InRange(WS.ConcSteelIndex, RebarSteel)
                    WS.FyRebar = RebarSteel(WS.ConcSteelIndex).Ft(0)
                End If
                If Steel IsNot Nothing AndAlso Steel.Length > 0 Then
                    WS.SteelMatIndex = InRange(WS.SteelMatIndex, Steel)
                    Dim S As StructuralMaterial = Steel(WS.SteelMatIndex)
                    WS.FySteel = S.Ft(0)
                    WS.Esteel = S.E
                    WS.gSteel = S.g
                End If
            Next
        End Sub
        ''' <summary>
        ''' An axisymmetric (circular shaft) section needs walls that carry hoop forces. True (and
        ''' a message when ShowWarning) when a wall is a sheet or soldier pile wall.
        ''' </summary>
        Public Function CheckAxisymWallProp(ByRef ShowWarning As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean
            If ShapeType <> ExcShape.Axisymmetric Then Return False
            For w As Integer = 0 To GetNumberOfWalls()
                If GetWallSection(w, P3).WallType <= 1 Then
                    If ShowWarning Then MsgBox("Axisymmetric analysis: wall " & w & " (" & Staging(w).MyWall.Name & ") is a sheet or soldier pile wall, which cannot carry hoop forces.", MsgBoxStyle.Exclamation)
                    Return True
                End If
            Next
            Return False
        End Function
        ''' <summary>Each wall's results take the spacing of its wall section.</summary>
        Public Sub SetWallResultSpacings(ByRef WallSections() As MOD_Walls.Wall)
            For Each H As MOD_StageHolders.StageHolder In Staging
                Dim i As Integer = InRange(H.MyWall.MyWallIndex, WallSections)
                H.Wres.S = WallSections(i).S
            Next
        End Sub
        ''' <summary>
        ''' Runs the finite element analysis of the section in a working folder of its own: the
        ''' model is generated and meshed (mesh), written (model), solved by the FE engine found
        ''' beside the program (results), and its results read back into the section.
        ''' </summary>
        Public Sub PerformFEM(ByVal DSindex As Integer, ByRef DS As DesignSection, ByRef MySoils() As MODsoils.Soil, ByRef MyScratch As ScratchWriter)
            Dim Root As String = IO.Path.Combine(IO.Path.GetTempPath(), "VALRANO", "FEM", "DS" & DSindex)
            Dim MeshDir As String = IO.Path.Combine(Root, "mesh")
            Dim ModelDir As String = IO.Path.Combine(Root, "model")
            Dim ResultDir As String = IO.Path.Combine(Root, "results")
            For Each D As String In {MeshDir, ModelDir, ResultDir}
                IO.Directory.CreateDirectory(D)
            Next
            Dim SI As New systematicInteractor(DS, MySoils, systematicInteractor.QuadTriangles, DS.ProjectInfo.Left, DS.ProjectInfo.Right, DS.ProjectInfo.Bottom, DS.ProjectInfo.Top, DS.FE_MeshCoarseness)
            femInteractorSYS = SI
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("FEM analysis of design section " & DSindex & " in " & Root)
            SI.GenerateFEMSystemPlastic(MeshDir)
            If SI.PreAnalysisFail Then Exit Sub
            SI.RecordModel(ModelDir)
            SI.RunAnalysis(DSindex, Root, ModelDir, ResultDir, DS, ModMain.ParentDirectory, DS.FE_SolverAlgorithm, 0)
            SI.ImportData(ResultDir, DSindex, DS)
            ' The stress contour values (effective and total stresses, head, pore pressures at the mesh nodes) of each stage go to the calculation log.
            If MyScratch Is Nothing Then Exit Sub
            For n As Integer = 0 To DS.GetNumberOfStages
                If Not DS.Stages(n).FEM_IsCalculated Then Continue For
                Dim S(,) As String = Nothing
                SI.PostProcessStressContourresults(S, ResultDir, DSindex, n, DS, True)
                MyScratch.WriteMSG("FEM stresses at the mesh nodes, stage " & n)
                For r As Integer = 0 To S.GetUpperBound(1)
                    MyScratch.WriteMSG(String.Join(vbTab, Enumerable.Range(0, S.GetUpperBound(0) + 1).Select(Function(c) S(c, r))))
                Next
            Next
        End Sub

        ''' <summary>
        ''' Places section D in plan along the line (X1, Y1) to (X2, Y2) with wall 0 at plan point
        ''' (Xw, Yw): the section heads from the first point to the second, its extents reach both
        ''' points, and its stage-0 ground follows the project's topography where there is one.
        ''' </summary>
        Private Shared Sub PlaceSectionInPlan(ByRef D As DesignSection, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double,
                                              ByVal Xw As Double, ByVal Yw As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            D.AngleFromY = Math.Atan2(Y2 - Y1, X2 - X1) * 180 / Math.PI
            D.MoveDX(Xw - D.Staging(0).MyWall.X)
            For Each H As MOD_StageHolders.StageHolder In D.Staging
                H.MyWall.Y = Yw
            Next
            Dim dL As Double = Math.Sqrt((Xw - X1) ^ 2 + (Yw - Y1) ^ 2)
            Dim dR As Double = Math.Sqrt((X2 - Xw) ^ 2 + (Y2 - Yw) ^ 2)
            D.ProjectInfo.Left = Xw - dL : D.ProjectInfo.Right = Xw + dR
            For Each H As MOD_StageHolders.StageHolder In D.Staging
                For Each S As MOD_StageClass.Stage In H.S
                    If S.SurfaceL IsNot Nothing AndAlso S.SurfaceL.Length > 0 Then S.SurfaceL(0).X = Math.Min(S.SurfaceL(0).X, D.ProjectInfo.Left)
                    If S.SurfaceR IsNot Nothing AndAlso S.SurfaceR.Length > 0 Then S.SurfaceR(S.SurfaceR.GetUpperBound(0)).X = Math.Max(S.SurfaceR(S.SurfaceR.GetUpperBound(0)).X, D.ProjectInfo.Right)
                Next
            Next
            If P3.Surfaces3D IsNot Nothing AndAlso P3.Surfaces3D.Count > 0 Then
                MOD_3D_Project.Project3D_Deep.GenerateSurfacePointsDSfromTopoLeft(D, P3, -1)
                MOD_3D_Project.Project3D_Deep.GenerateSurfacePointsDSfromTopoRight(D, P3, 0)
            End If
            D.ExamineWallBottomAndModelDimensions(P3)
        End Sub

        ''' <summary>A new section in the project's units with no standing wall, for sections through tunnels and embankments.</summary>
        Private Shared Function NewSectionWithoutWall(ByRef P3 As MOD_3D_Project.Project3D_Deep) As DesignSection
            Dim D As New DesignSection
            D.ProjectInfo = P3.GeneralInfo
            D.MyInfo = P3.GeneralInfo
            D.Staging(0).S(0).SetDefaultStageMethods(D, 0, 0)
            For Each S As MOD_StageClass.Stage In D.Staging(0).S
                S.BaseWallIsActive = False
                S.AnyWallIsActive = False
            Next
            Return D
        End Function

        ''' <summary>
        ''' Raises the ground line S to the embankment of template T whose crest (elevation Zc, TOP_WIDTH
        ''' wide) is centred at section X Xc: its sides fall at the template's slopes until they meet the ground.
        ''' </summary>
        Private Shared Sub RaiseGroundToEmbankment(ByRef S() As Dpoint, ByVal T As MOD_EmbankmentTemplate.EmbankmentTemplate, ByVal Xc As Double, ByVal Zc As Double)
            If S Is Nothing OrElse S.Length < 2 Then Exit Sub
            Dim Q As Double = T.TOP_WIDTH / 2
            Dim E As Func(Of Double, Double) = Function(v) Zc - Math.Max(0, Xc - Q - v) * T.SLOPE_LEFT_V / T.SLOPE_LEFT_H - Math.Max(0, v - Xc - Q) * T.SLOPE_RIGHT_V / T.SLOPE_RIGHT_H
            Dim G As List(Of Dpoint) = S.ToList
            Dim X As List(Of Double) = G.Select(Function(p) p.X).Concat({Xc - Q, Xc + Q}.Where(Function(v) v > G(0).X AndAlso v < G.Last.X)).Distinct.OrderBy(Function(v) v).ToList
            ' The toes: between two of these points both lines are straight, so a side meets the ground where their difference changes sign.
            For i As Integer = X.Count - 2 To 0 Step -1
                Dim d0 As Double = E(X(i)) - SlopeInterpY(G, X(i)), d1 As Double = E(X(i + 1)) - SlopeInterpY(G, X(i + 1))
                If d0 * d1 < 0 Then X.Insert(i + 1, X(i) + (X(i + 1) - X(i)) * d0 / (d0 - d1))
            Next
            MOD_3D_Project.Project3D_Deep.SetSurfaceArrayFromList(S, X.Select(Function(v) New Dpoint With {.X = v, .Y = Math.Max(E(v), SlopeInterpY(G, v))}).ToList)
        End Sub

        ''' <summary>
        ''' A section along the plan line L (its first to its last point) through the project's
        ''' wall perimeters: wall 0 stands where the line first crosses a wall segment, and the
        ''' section starts as a copy of the segment's design section when it has one (else a new
        ''' section with the segment's wall section). Without OptAddStages only stage 0 is kept.
        ''' Nothing when the line crosses no wall.
        ''' </summary>
        Public Shared Function GenerateFrom3DPlanAndSection(ByRef L As ModBorings.SurfaceLine, ByRef WallPerimeters As List(Of WallPerimeter), ByRef P3 As MOD_3D_Project.Project3D_Deep, ByVal OptAddStages As Boolean) As DesignSection
            If L Is Nothing OrElse L.PT Is Nothing OrElse L.PT.Length < 2 OrElse WallPerimeters Is Nothing Then Return Nothing
            Dim A As Dpoint = L.PT(0), B As Dpoint = L.PT(L.PT.GetUpperBound(0))
            Dim BestT As Double = Double.MaxValue
            Dim BestSeg As WallSegment = Nothing
            Dim Xc, Yc As Double
            For Each WP As WallPerimeter In WallPerimeters
                If WP.SEGS Is Nothing Then Continue For
                For Each SG As WallSegment In WP.SEGS
                    Dim N1 As NODE = SG.GetStartVertexDX(P3.NODES, P3.NODES_VAR)
                    Dim N2 As NODE = SG.GetEndVertexDX(P3.NODES, P3.NODES_VAR)
                    Dim den As Double = (B.X - A.X) * (N2.Y - N1.Y) - (B.Y - A.Y) * (N2.X - N1.X)
                    If Math.Abs(den) < 0.000000001 Then Continue For
                    Dim t As Double = ((N1.X - A.X) * (N2.Y - N1.Y) - (N1.Y - A.Y) * (N2.X - N1.X)) / den
                    Dim u As Double = ((N1.X - A.X) * (B.Y - A.Y) - (N1.Y - A.Y) * (B.X - A.X)) / den
                    If t >= 0 AndAlso t <= 1 AndAlso u >= 0 AndAlso u <= 1 AndAlso t < BestT Then
                        BestT = t : BestSeg = SG
                        Xc = A.X + t * (B.X - A.X) : Yc = A.Y + t * (B.Y - A.Y)
                    End If
                Next
            Next
            If BestSeg Is Nothing Then Return Nothing
            Dim D As New DesignSection
            If BestSeg.DSindex >= 0 AndAlso P3.DesignSections IsNot Nothing AndAlso BestSeg.DSindex <= P3.DesignSections.GetUpperBound(0) Then
                P3.DesignSections(BestSeg.DSindex).Copy_DesignSection(D, True, True, True, True, True, True, True, False, False, False, False, True, True, P3)
            Else
                D.ProjectInfo = P3.GeneralInfo
                D.MyInfo = P3.GeneralInfo
                D.Staging(0).MyWall.MyWallIndex = Math.Max(0, BestSeg.WallIndex)
            End If
            If Not OptAddStages Then
                For Each H As MOD_StageHolders.StageHolder In D.Staging
                    While H.S.Count > 1
                        H.S.RemoveAt(H.S.Count - 1)
                    End While
                Next
                D.Nstages = 0
            End If
            PlaceSectionInPlan(D, A.X, A.Y, B.X, B.Y, Xc, Yc, P3)
            D.Name = "Section at " & Math.Round(Xc, 2) & ", " & Math.Round(Yc, 2)
            Return D
        End Function

        ''' <summary>
        ''' A section across the plan line SP1 to SP2 (no standing wall, its origin at the middle)
        ''' with a tunnel instance wherever the line crosses a segment of the project's utility
        ''' networks. The crossings are listed in U (network index, segment index and plan point).
        ''' With UseWizardTunnel each instance is a copy of TIwiz placed at the crossing, and the
        ''' section has the construction stages that the wizard gave design section 0 (the plan opens
        ''' it there).
        ''' </summary>
        Public Shared Function GenerateFrom3DPlanAndSectionWithTunnelInstances(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef SP1 As NODE, ByRef SP2 As NODE, ByRef U As List(Of MOD_UtilityLines.UtilityIntersectionTemp),
                                                                               ByVal UseWizardTunnel As Boolean, ByRef TIwiz As MOD_Tunnels.TunnelInstance) As DesignSection
            Dim D As DesignSection = NewSectionWithoutWall(P3)
            While UseWizardTunnel AndAlso D.GetNumberOfStages < P3.DesignSections(0).GetNumberOfStages
                D.AddStage(P3)
            End While
            PlaceSectionInPlan(D, SP1.X, SP1.Y, SP2.X, SP2.Y, (SP1.X + SP2.X) / 2, (SP1.Y + SP2.Y) / 2, P3)
            If U Is Nothing Then U = New List(Of MOD_UtilityLines.UtilityIntersectionTemp)
            If P3.UtilityNetworks Is Nothing Then Return D
            For iU As Integer = 0 To P3.UtilityNetworks.Count - 1
                Dim Hit As MOD_UtilityLines.UtilityIntersectionTemp = Nothing
                Dim Items As List(Of MOD_UtilityLines.ItemLineSegment) = P3.UtilityNetworks(iU).Items
                For k As Integer = 0 To Items.Count - 1
                    Dim Pts As List(Of MOD_UtilityLines.ItemLinePoint) = Items(k).Items
                    For m As Integer = 0 To Pts.Count - 2
                        Dim x3 As Double = Pts(m).N1.x, y3 As Double = Pts(m).N1.y, x4 As Double = Pts(m + 1).N1.x, y4 As Double = Pts(m + 1).N1.y
                        Dim dd As Double = (SP2.X - SP1.X) * (y4 - y3) - (SP2.Y - SP1.Y) * (x4 - x3)
                        If Math.Abs(dd) < 0.000000001 Then Continue For
                        Dim t As Double = ((x3 - SP1.X) * (y4 - y3) - (y3 - SP1.Y) * (x4 - x3)) / dd
                        Dim s As Double = ((x3 - SP1.X) * (SP2.Y - SP1.Y) - (y3 - SP1.Y) * (SP2.X - SP1.X)) / dd
                        If t < 0 OrElse t > 1 OrElse s < 0 OrElse s > 1 Then Continue For
                        Dim N As New NODE
                        N.X = SP1.X + t * (SP2.X - SP1.X)
                        N.Y = SP1.Y + t * (SP2.Y - SP1.Y)
                        N.Z = Pts(m).N1.z + s * (Pts(m + 1).N1.z - Pts(m).N1.z)
                        If Hit Is Nothing Then Hit = New MOD_UtilityLines.UtilityIntersectionTemp With {.ItemIndex = iU}
                        Dim SI As New MOD_UtilityLines.UtilityItemSegInter With {.ItemIndex = k}
                        SI.N.Add(N)
                        SI.Itms.Add(m)
                        Hit.Itms.Add(SI)
                        If UseWizardTunnel AndAlso TIwiz IsNot Nothing Then
                            Dim TI As MOD_Tunnels.TunnelInstance = TIwiz.Clone(False)
                            TI.X = D.GetProjectedXCoordinateToDSlocalXaxis(N.X, N.Y)
                            TI.Z = N.Z
                            TI.Tag = DesignSectionTagManager.TunnelPrefix & (D.TunnelInstances.Count + 1)
                            D.TunnelInstances.Add(TI)
                        End If
                    Next
                Next
                If Hit IsNot Nothing Then U.Add(Hit)
            Next
            Return D
        End Function

        ''' <summary>
        ''' A section across the plan line SP1 to SP2 (no standing wall but a template's, its origin at the middle)
        ''' with its ground from the topography, embankments included: where the line crosses an
        ''' embankment line, the ground rises to the embankment's template (crest at the line's
        ''' elevation). With OptAddStages the condensed model (OptCondensedModel) has two stages, the
        ''' ground as it was and then with the embankments; otherwise the section has the plan's
        ''' stages, each with the embankment legs active in it. Without OptAddStages it has one
        ''' stage, the ground as it stands. With OptSetCustomWater the water stands at ELwaterLeft
        ''' on the left and ELwaterRight on the right.
        ''' </summary>
        Public Shared Function GenerateFrom3DPlanAndSectionWithEmbankmentIntersection(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef SP1 As NODE, ByRef SP2 As NODE, ByVal OptAddStages As Boolean,
                                                                                      ByVal OptSetCustomWater As Boolean, ByVal ELwaterLeft As Double, ByVal ELwaterRight As Double, ByVal OptCondensedModel As Boolean) As DesignSection
            Dim D As DesignSection = NewSectionWithoutWall(P3)
            PlaceSectionInPlan(D, SP1.X, SP1.Y, SP2.X, SP2.Y, (SP1.X + SP2.X) / 2, (SP1.Y + SP2.Y) / 2, P3)
            If OptAddStages Then
                While D.GetNumberOfStages < If(OptCondensedModel, 1, P3.MaxNumberOfStages)
                    D.AddStage(P3)
                End While
            End If
            Dim NS As Integer = D.GetNumberOfStages
            Dim Fill As MOD_EmbankmentTemplate.EmbankmentTemplate = Nothing
            For n As Integer = If(OptCondensedModel, NS, 0) To NS
                For Each EL As MOD_UtilityLines.UtilityNetwork In P3.EmbankmentLines
                    For Each G As MOD_UtilityLines.ItemLineSegment In EL.Items
                        Dim T As MOD_EmbankmentTemplate.EmbankmentTemplate = MOD_EmbankmentTemplate.EmbankmentTemplate.ReturnBasedOnTag(G.SECTION_TAG, P3.EmbankmentTemplates)
                        Dim Legs As New List(Of Integer)
                        Dim Cross As List(Of NODE) = G.ListOfIntersectionPointsWithLineWithItemList(SP1, SP2, Legs)
                        For k As Integer = 0 To Cross.Count - 1
                            If T Is Nothing OrElse Not (OptCondensedModel OrElse G.IsActiveGeneral(n, G.Items(Legs(k)), G.Items(Legs(k) + 1))) Then Continue For
                            Dim Xc As Double = D.GetProjectedXCoordinateToDSlocalXaxis(Cross(k).X, Cross(k).Y)
                            If T.UseWall Then ' the template's wall as wall 0 at the crossing, embedded below the ground there before the embankment
                                Dim W As MOD_WallTemplate.WallInstance = D.Staging(0).MyWall, S As MOD_StageClass.Stage = D.Staging(0).S(n)
                                W.MyWallIndex = T.WallSectionIndex : W.Top = If(T.UseStickUpElevation, T.WallTopEL, Cross(k).Z)
                                W.L = W.Top - SlopeInterpY(S.SurfaceL.ToList, Xc) + T.WallEmbedBelowBase : S.BaseWallIsActive = True : S.AnyWallIsActive = True
                            End If
                            RaiseGroundToEmbankment(D.Staging(0).S(n).SurfaceL, T, Xc, Cross(k).Z)
                            RaiseGroundToEmbankment(D.Staging(0).S(n).SurfaceR, T, Xc, Cross(k).Z)
                            Fill = T
                        Next
                    Next
                Next
            Next
            ' The template's fill (SOIL_INDEX) lies on the section's boring: the section takes a copy of it, added to the
            ' project's borings, with a top layer of the fill from the highest ground of the last stage down to the boring's top.
            If Fill IsNot Nothing Then
                Dim B As MOD_BoringClass.Boring = Nothing
                P3.Borings(D.BoringIndex).CopyTo(B)
                B.MyLayers.Insert(1, New MOD_BoringClass.SoilLayer With {.EL = D.Staging(0).S(NS).SurfaceL.Concat(D.Staging(0).S(NS).SurfaceR).Max(Function(p) p.Y), .LayerIndx = Fill.SOIL_INDEX})
                P3.Borings.Add(B)
                D.BoringIndex = P3.Borings.Count - 1
            End If
            D.ExamineWallBottomAndModelDimensions(P3)
            If OptSetCustomWater Then
                For Each H As MOD_StageHolders.StageHolder In D.Staging
                    For Each S As MOD_StageClass.Stage In H.S
                        S.Water.UseCustomSurface = False : S.Water.Type = 2 ' the levels as given, not drawn down to the ground in front of the wall
                        S.Water.Z = ELwaterLeft
                        S.Water.Zexc = ELwaterRight
                    Next
                Next
            End If
            Return D
        End Function

        '================ shared helpers over all sections
        ''' <summary>Indexes of the sections linked to section ParentIndex.</summary>
        Public Shared Function ListOfLinkedDS(ByRef DS() As DesignSection, ByVal ParentIndex As Integer) As List(Of Integer)
            Dim L As New List(Of Integer)
            For i As Integer = 0 To DS.GetUpperBound(0)
                If i <> ParentIndex AndAlso DS(i).LinkToDesignSection AndAlso DS(i).LinkIndex = ParentIndex Then L.Add(i)
            Next
            Return L
        End Function
        ''' <summary>Number of parent (not linked) sections whose walls use gravity wall section IRT, other than iParent.</summary>
        Public Shared Function NumberOfParentDSusingSameRTwall(ByRef DS() As DesignSection, ByVal iParent As Integer, ByVal IRT As Integer) As Integer
            Dim N As Integer
            For i As Integer = 0 To DS.GetUpperBound(0)
                If i = iParent OrElse DS(i).LinkToDesignSection Then Continue For
                For Each H As MOD_StageHolders.StageHolder In DS(i).Staging
                    If H.MyWall.UseRT_Wall AndAlso H.MyWall.MyRT_WallIndex = IRT Then N += 1 : Exit For
                Next
            Next
            Return N
        End Function
        ''' <summary>Draws each section's plan line (from its left to its right limit) and its name on the plan.</summary>
        Public Shared Sub DrawSectionsOnPlan(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef MyPen As Pen, ByVal Xo As Double, ByVal Yo As Double, ByRef DS() As DesignSection)
            If DS Is Nothing Then Exit Sub
            For i As Integer = 0 To DS.GetUpperBound(0)
                Dim D As DesignSection = DS(i)
                If D Is Nothing Then Continue For
                Dim x1, y1, x2, y2 As Double
                D.PlanPointAtX(D.ProjectInfo.Left, x1, y1)
                D.PlanPointAtX(D.ProjectInfo.Right, x2, y2)
                Dim P1 As New PointF(CSng(Xo + (x1 - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - y1) * MyG.ScaleY))
                Dim P2 As New PointF(CSng(Xo + (x2 - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - y2) * MyG.ScaleY))
                g.DrawLine(MyPen, P1, P2)
                Using F As New Font("Arial", 8)
                    Using Br As New SolidBrush(MyPen.Color)
                        g.DrawString(D.Name, F, Br, P2)
                    End Using
                End Using
                D.MyPlanDetect.GRP.Reset()
                D.MyPlanDetect.GRP.AddLine(P1, P2)
            Next
        End Sub

    End Class

End Module
