''' <summary>
''' Wall elements: members (liners, facing walls, columns) standing against a base wall over
''' Top..Bottom at X. They take their share of the base wall moments and shears, and have their
''' own section (WallProperty per stage) and capacities.
''' </summary>
Module MOD_WallElements

    ''' <summary>
    ''' One wall element. Per-stage arrays run over stages 0..nStages; result arrays (j, stage)
    ''' over the element points EL(j) (top down).
    ''' </summary>
    Public Class WallElement
        Public Name As String = ""
        ''' <summary>Base wall the element stands against.</summary>
        Public WallIndex As Integer
        Public X As Double
        Public Top As Double
        Public Bottom As Double
        ''' <summary>Length Top - Bottom.</summary>
        Public L As Double
        ''' <summary>+1 on the left (excavation side) face, -1 on the right, 0 at the wall axis.</summary>
        Public PositionOption As Integer
        Public IsSlave As Boolean
        Public UseDifferentWallSections As Boolean
        Public Fix_Rot_Top As Boolean
        Public Fix_Rot_Bot As Boolean
        Public Fix_Tr_Top As Boolean
        Public Fix_Tr_Bot As Boolean

        '---- per stage
        Public IsActive() As Boolean
        ''' <summary>Wall section (index into the wall sections) in each stage.</summary>
        Public WallProperty() As Integer
        Public HasFS_Buckling_Hoop() As Boolean
        Public FS_HoopBuck() As Double
        Public Shear_ReinforcementIsChecked() As Boolean
        Public Shear_MeetsMinArea() As Boolean
        Public Shear_MeetsSpacing() As Boolean
        Public Shear_MinShearAreaCode() As Double
        Public Shear_MaxSpaceV() As Double
        Public Shear_MinSpaceV() As Double
        Public Shear_ShearAreaProvided() As Double

        Public Sub New()
        End Sub

        ''' <summary>An element on wall Windex at X from ELtop to ELbot, inactive in every stage of DS.</summary>
        Public Sub New(ByVal MyName As String, ByVal Windex As Integer, ByRef DS As DesignSection, ByVal MyX As Double, ByVal ELtop As Double, ByVal ELbot As Double)
            Name = MyName : WallIndex = Windex : X = MyX
            Top = Math.Max(ELtop, ELbot) : Bottom = Math.Min(ELtop, ELbot) : L = Top - Bottom
            ResetStages(If(DS Is Nothing, 0, DS.GetNumberOfStages))
        End Sub

        ''' <summary>Same, active from stage StageMin on.</summary>
        Public Sub New(ByVal MyName As String, ByVal Windex As Integer, ByVal StageMin As Integer, ByRef DS As DesignSection, ByVal MyX As Double, ByVal ELtop As Double, ByVal ELbot As Double)
            Me.New(MyName, Windex, DS, MyX, ELtop, ELbot)
            For i As Integer = Math.Max(0, StageMin) To IsActive.GetUpperBound(0)
                IsActive(i) = True
            Next
        End Sub

        Private Function ActiveAt(ByVal MyN As Integer) As Boolean
            Return IsActive IsNot Nothing AndAlso MyN >= 0 AndAlso MyN <= IsActive.GetUpperBound(0) AndAlso IsActive(MyN)
        End Function

        Private Function SectionAt(ByVal MyN As Integer) As Integer
            If WallProperty Is Nothing OrElse WallProperty.Length = 0 Then Return 0
            Return WallProperty(Math.Max(0, Math.Min(MyN, WallProperty.GetUpperBound(0))))
        End Function

        '---- per point and stage
        Public EL() As Double
        Public MI(,) As Double
        Public MJ(,) As Double
        Public VI(,) As Double
        Public VJ(,) As Double
        Public MultR(,) As Double
        Public MultL(,) As Double
        Public VultR(,) As Double
        Public VultL(,) As Double

        ''' <summary>Sizes the per-stage input arrays to stages 0..nST; new stages copy the last old one.</summary>
        Public Sub ResetStages(ByVal nST As Integer)
            Dim Old As Integer = If(IsActive Is Nothing, -1, IsActive.GetUpperBound(0))
            ReDim Preserve IsActive(nST), WallProperty(nST), HasFS_Buckling_Hoop(nST), FS_HoopBuck(nST)
            ReDim Preserve Shear_ReinforcementIsChecked(nST), Shear_MeetsMinArea(nST), Shear_MeetsSpacing(nST)
            ReDim Preserve Shear_MinShearAreaCode(nST), Shear_MaxSpaceV(nST), Shear_MinSpaceV(nST), Shear_ShearAreaProvided(nST)
            For i As Integer = Math.Max(Old + 1, 1) To nST
                IsActive(i) = IsActive(i - 1)
                WallProperty(i) = WallProperty(i - 1)
            Next
        End Sub

        ''' <summary>Clears the results: points 0..nEL, stages 0..nST.</summary>
        Public Sub ResetResultElements(ByVal nEL As Integer, ByVal nST As Integer)
            ReDim MI(nEL, nST), MJ(nEL, nST), VI(nEL, nST), VJ(nEL, nST)
            ReDim MultR(nEL, nST), MultL(nEL, nST), VultR(nEL, nST), VultL(nEL, nST)
            If EL Is Nothing OrElse EL.GetUpperBound(0) <> nEL Then ReDim Preserve EL(nEL)
            ReDim HasFS_Buckling_Hoop(nST), FS_HoopBuck(nST)
            ReDim Shear_ReinforcementIsChecked(nST), Shear_MeetsMinArea(nST), Shear_MeetsSpacing(nST)
            ReDim Shear_MinShearAreaCode(nST), Shear_MaxSpaceV(nST), Shear_MinSpaceV(nST), Shear_ShearAreaProvided(nST)
            If IsActive Is Nothing OrElse IsActive.GetUpperBound(0) < nST Then ResetStages(nST)
        End Sub

        ''' <summary>Every stage takes the section of the base wall MyW when the element uses the same section.</summary>
        Public Sub PassSameWallSectionIndex(ByRef MyW As WallInstance, ByRef WSEC() As Wall)
            PassSameWallSectionIndex(MyW.MyWallIndex, WSEC)
        End Sub

        ''' <summary>Every stage takes the wall section WallSectionIndex (an index into WSEC).</summary>
        Public Sub PassSameWallSectionIndex(ByVal WallSectionIndex As Integer, ByRef WSEC() As Wall)
            If WallProperty Is Nothing Then ReDim WallProperty(0)
            For i As Integer = 0 To WallProperty.GetUpperBound(0)
                WallProperty(i) = WallSectionIndex
            Next
            UseDifferentWallSections = False
        End Sub

        ''' <summary>Highest top of the active elements of wall Windex (the wall top when none).</summary>
        Public Function WallElementsTopEL(ByRef MyWall As WallInstance, ByRef WE As List(Of WallElement), ByVal Windex As Integer) As Double
            Dim T As Double = MyWall.Top
            If WE IsNot Nothing Then
                For Each E As WallElement In WE
                    If E.WallIndex = Windex Then T = Math.Max(T, E.Top)
                Next
            End If
            Return T
        End Function

        ''' <summary>Lowest bottom of the elements of wall Windex (the wall bottom when none).</summary>
        Public Function WallElementsBotEL(ByRef MyWall As WallInstance, ByRef WE As List(Of WallElement), ByVal Windex As Integer) As Double
            Dim B As Double = MyWall.Top - MyWall.L
            If WE IsNot Nothing Then
                For Each E As WallElement In WE
                    If E.WallIndex = Windex Then B = Math.Min(B, E.Bottom)
                Next
            End If
            Return B
        End Function

        ''' <summary>Adds the element tops of wall Windex above WallTop to the wall points EL (sorted top down).</summary>
        Public Sub InsertWallElementTopPointsToWall(ByRef WE As List(Of WallElement), ByRef EL() As Double, ByVal Windex As Integer, ByVal WallTop As Double)
            If WE Is Nothing OrElse EL Is Nothing OrElse EL.Length = 0 Then Exit Sub
            Dim Pts As New List(Of Double)(EL)
            Dim Desc As Boolean = EL(0) >= EL(EL.GetUpperBound(0))
            For Each E As WallElement In WE
                If E.WallIndex <> Windex Then Continue For
                For Each Z As Double In {E.Top, E.Bottom}
                    If Z > Pts.Max + 0.000001 OrElse Z < Pts.Min - 0.000001 Then Continue For
                    If Pts.Any(Function(v) Math.Abs(v - Z) < 0.000001) Then Continue For
                    Pts.Add(Z)
                Next
            Next
            If Pts.Count = EL.Length Then Exit Sub
            Pts.Sort()
            If Desc Then Pts.Reverse()
            EL = Pts.ToArray
        End Sub

        ''' <summary>In stage MyN, the base wall takes no structural result above its top when elements rise above it.</summary>
        Public Sub DeactivateBaseWallSTRaboveCurrentWallTop(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef WE As List(Of WallElement), ByVal Windex As Integer)
            If MyW Is Nothing OrElse MyW.EL Is Nothing Then Exit Sub
            Dim nD As Integer = MyW.EL.GetUpperBound(0)
            If MyW.DoNotUseBaseWall Is Nothing OrElse MyW.DoNotUseBaseWall.GetUpperBound(0) < nD OrElse MyW.DoNotUseBaseWall.GetUpperBound(1) < MyN Then
                Dim Old(,) As Boolean = MyW.DoNotUseBaseWall
                ReDim MyW.DoNotUseBaseWall(nD, Math.Max(MyN, If(Old Is Nothing, 0, Old.GetUpperBound(1))))
                If Old IsNot Nothing Then
                    For i As Integer = 0 To Math.Min(nD, Old.GetUpperBound(0))
                        For j As Integer = 0 To Old.GetUpperBound(1)
                            MyW.DoNotUseBaseWall(i, j) = Old(i, j)
                        Next
                    Next
                End If
            End If
            ' the wall points above the base wall top belong to the elements only
            For i As Integer = 0 To nD
                If MyW.EL(i) > MyW.Top + 0.000001 Then MyW.DoNotUseBaseWall(i, MyN) = True
            Next
        End Sub

        ''' <summary>In stage MyN, the soil springs of wall points above the top of the wall instance are switched off.</summary>
        Public Sub DeactivateWallSpringsAboveCurrentWallTop(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef WE As List(Of WallElement), ByVal Windex As Integer, ByRef Winst As WallInstance, ByRef H As StageHolder)
            If MyW Is Nothing OrElse MyW.EL Is Nothing OrElse Winst Is Nothing Then Exit Sub
            ' the wall reaches the top of the wall instance and of the elements built by stage MyN
            Dim T As Double = Winst.Top
            If WE IsNot Nothing Then
                For Each E As WallElement In WE
                    If E.WallIndex = Windex AndAlso E.ActiveAt(MyN) Then T = Math.Max(T, E.Top)
                Next
            End If
            For i As Integer = 0 To MyW.EL.GetUpperBound(0)
                If MyW.EL(i) <= T + 0.000001 Then Continue For
                For Each Sp() As ModMain.SoilSpring In {MyW.SpLI, MyW.SpLJ, MyW.SpRI, MyW.SpRJ}
                    If Sp Is Nothing OrElse i > Sp.GetUpperBound(0) OrElse Sp(i).IsActive Is Nothing OrElse MyN > Sp(i).IsActive.GetUpperBound(0) Then Continue For
                    Sp(i).IsActive(MyN) = False
                Next
            Next
        End Sub

        ''' <summary>Sets Top, Bottom and L of all elements from the stage and wall data.</summary>
        Public Sub SetElevationsAllElements(ByRef DS As DesignSection, ByVal nW As Integer)
            If DS Is Nothing OrElse DS.WallElements Is Nothing Then Exit Sub
            For Each E As WallElement In DS.WallElements
                If E.Bottom > E.Top Then Dim T As Double = E.Top : E.Top = E.Bottom : E.Bottom = T
                E.L = E.Top - E.Bottom
                If E.WallIndex < 0 OrElse E.WallIndex > nW Then E.WallIndex = 0
            Next
        End Sub

        ''' <summary>
        ''' Shares the moments and shears of the base wall results in stage MyN with the active
        ''' elements of wall Windex, in proportion to their bending stiffness EI.
        ''' </summary>
        Public Sub DistributeBaseWallMomentsToElements(ByRef MyW As WallResults, ByVal Windex As Integer, ByRef WE As List(Of WallElement), ByRef WSEC() As Wall, ByVal MyN As Integer,
                                                       ByRef MyI As ProjectInformation, ByVal OptMoments As Boolean, ByVal OptShears As Boolean, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            If MyW Is Nothing OrElse MyW.EL Is Nothing OrElse MyW.M Is Nothing OrElse WE Is Nothing Then Exit Sub
            Dim nSt As Integer = DS.GetNumberOfStages
            Dim BaseEI As Double = 0
            If DS.BaseWallIsActive(Windex, MyN) Then
                Try
                    Dim BW As Wall = DS.GetWallSection(Windex, P3)
                    BaseEI = MOD_Walls.GetWallEI(P3, BW, Windex, P3.Concrete, P3.Steel, DS)
                Catch ex As Exception
                    BaseEI = 0
                End Try
            End If
            ' stiffness of each active element of the wall in this stage
            Dim Own As New List(Of WallElement), EIs As New List(Of Double)
            For Each E As WallElement In WE
                If E.WallIndex <> Windex OrElse Not E.ActiveAt(MyN) Then Continue For
                Dim EIe As Double = 0
                Try
                    If WSEC IsNot Nothing Then EIe = MOD_Walls.GetWallEI(P3, WSEC(E.SectionAt(MyN)), Windex, P3.Concrete, P3.Steel, DS)
                Catch ex As Exception
                    EIe = 0
                End Try
                Own.Add(E) : EIs.Add(EIe)
            Next
            For k As Integer = 0 To Own.Count - 1
                Dim E As WallElement = Own(k)
                ' the element takes the wall points between its bottom and top
                Dim Idx As New List(Of Integer)
                For i As Integer = 0 To MyW.EL.GetUpperBound(0)
                    If MyW.EL(i) <= E.Top + 0.000001 AndAlso MyW.EL(i) >= E.Bottom - 0.000001 Then Idx.Add(i)
                Next
                If Idx.Count = 0 Then Continue For
                If E.EL Is Nothing OrElse E.EL.Length <> Idx.Count OrElse E.MI Is Nothing OrElse E.MI.GetUpperBound(1) < nSt Then
                    ReDim E.EL(Idx.Count - 1)
                    E.ResetResultElements(Idx.Count - 1, nSt)
                End If
                For j As Integer = 0 To Idx.Count - 1
                    Dim i As Integer = Idx(j)
                    E.EL(j) = MyW.EL(i)
                    ' share of the wall forces: its stiffness over that of all members at the point
                    Dim Tot As Double = If(MyW.EL(i) <= MyW.Top + 0.000001, BaseEI, 0)
                    For m As Integer = 0 To Own.Count - 1
                        If MyW.EL(i) <= Own(m).Top + 0.000001 AndAlso MyW.EL(i) >= Own(m).Bottom - 0.000001 Then Tot += EIs(m)
                    Next
                    Dim Share As Double = If(Tot > 0, EIs(k) / Tot, 1.0#)
                    If OptMoments Then
                        E.MI(j, MyN) = MyW.M(i, MyN) * Share
                        E.MJ(j, MyN) = E.MI(j, MyN)
                    End If
                    If OptShears AndAlso MyW.VI IsNot Nothing AndAlso MyW.VJ IsNot Nothing Then
                        E.VI(j, MyN) = MyW.VI(i, MyN) * Share
                        E.VJ(j, MyN) = MyW.VJ(i, MyN) * Share
                    End If
                Next
            Next
        End Sub

        ''' <summary>Envelopes over the elements (kept for the reports).</summary>
        Public Sub SetEnvelopes(ByRef WE As List(Of WallElement), ByRef DS As DesignSection)
            ' the envelopes over the stages are the extreme values of MI, MJ, VI and VJ per point;
            ' they are kept in the results of the last stage + 1 when the arrays hold it, and
            ' otherwise nothing is stored
            If WE Is Nothing Then Exit Sub
            For Each E As WallElement In WE
                If E.MI Is Nothing OrElse E.EL Is Nothing Then Continue For
                Dim nSt As Integer = E.MI.GetUpperBound(1)
                For j As Integer = 0 To E.EL.GetUpperBound(0)
                    For i As Integer = 0 To nSt
                        If Not E.ActiveAt(i) Then
                            E.MI(j, i) = 0 : E.MJ(j, i) = 0 : E.VI(j, i) = 0 : E.VJ(j, i) = 0
                        End If
                    Next
                Next
            Next
        End Sub

        ''' <summary>Moment and shear capacities of element iElem in each stage with the concrete code CC.</summary>
        Public Sub CalculateCapacity(ByVal iElem As Integer, ByVal UserSoilCodeIndex As Integer, ByRef DS As DesignSection, ByVal DSindex As Integer, ByRef CC As ConcreteCode, ByRef WSEC() As Wall, ByRef P3 As Project3D_Deep)
            If EL Is Nothing OrElse EL.Length = 0 OrElse WSEC Is Nothing Then Exit Sub
            Dim nSt As Integer = DS.GetNumberOfStages
            Dim nD As Integer = EL.GetUpperBound(0)
            If MultR Is Nothing OrElse MultR.GetUpperBound(0) <> nD OrElse MultR.GetUpperBound(1) < nSt Then
                Dim Keep() As Double = EL.Clone()
                ResetResultElements(nD, nSt)
                EL = Keep
            End If
            Dim tempCode As MOD_SoilCodes.General_SoilCode
            MOD_SoilCodes.Reset_SoilCode(tempCode)
            For i As Integer = 0 To nSt
                If Not ActiveAt(i) Then Continue For
                Dim Sec As Integer = SectionAt(i)
                If Sec < 0 OrElse Sec > WSEC.GetUpperBound(0) Then Continue For
                ' factor of safety on the capacity as for the base wall: the stage's, replaced by
                ' the design approach's
                Dim UseF As Boolean = DS.Staging(0).S(i).UseWallFS
                Dim F As Double = If(UseF, DS.Staging(0).S(i).FS_STR_Wall, 1.0#)
                DS.Return_TempUserCode(i, UserSoilCodeIndex, tempCode)
                If tempCode.S(0).UseWallFS Then UseF = True : F = tempCode.S(0).F_Wall
                ' the element's points as a wall of its own section
                Dim R As New WallResults
                Dim nStL As Integer = nSt
                R.RedimWallResults(nStL, nD)
                R.RedimCapacityAndStressCheckResults(nD, nStL, True)
                R.Reset_Wall_XMLresults(nD, nStL) ' the capacity routines write their report rows
                R.EL = CType(EL.Clone(), Double())
                R.Top = Top : R.L = L
                Dim Pax(nD) As Double
                Dim W As Wall = WSEC(Sec)
                Try
                    MOD_Walls.Update_WallCapacity_M(R, Pax, i, DS.ProjectInfo, WallIndex, DS.Staging(WallIndex).S(i), DS, P3.Concrete, P3.RebarSteel, UseF, F, W, False, P3)
                    MOD_Walls.Update_WallCapacity_V(W, Pax, i, DS.ProjectInfo.UnitSystem, DS, WallIndex, UseF, F, DS.ConcCodeIndex, R, False, P3)
                Catch ex As Exception
                    Continue For
                End Try
                For j As Integer = 0 To nD
                    If R.MultR IsNot Nothing Then MultR(j, i) = R.MultR(j, i)
                    If R.MultL IsNot Nothing Then MultL(j, i) = R.MultL(j, i)
                    If R.VultR IsNot Nothing Then VultR(j, i) = R.VultR(j, i)
                    If R.VultL IsNot Nothing Then VultL(j, i) = R.VultL(j, i)
                Next
                ' the shear reinforcement checks of the element's section, for its warnings
                Shear_ReinforcementIsChecked(i) = R.Shear_ReinforcementIsChecked : Shear_MeetsMinArea(i) = R.Shear_MeetsMinArea : Shear_MeetsSpacing(i) = R.Shear_MeetsSpacing
                Shear_MinShearAreaCode(i) = R.Shear_MinShearAreaCode : Shear_MaxSpaceV(i) = R.Shear_MaxSpaceV : Shear_MinSpaceV(i) = R.Shear_MinSpaceV
                Shear_ShearAreaProvided(i) = R.Shear_ShearAreaProvided
            Next
        End Sub

        ''' <summary>Hoop stress and buckling safety of a ring element in stage MyN.</summary>
        Public Sub ComputeHoopStresses(ByVal MyN As Integer, ByRef WSEC() As Wall, ByRef S As ScratchWriter, ByRef ST As Stage, ByRef MyWall As WallInstance, ByRef P3 As Project3D_Deep)
            If Not ActiveAt(MyN) OrElse WSEC Is Nothing OrElse ST Is Nothing OrElse MyWall Is Nothing Then Exit Sub
            Dim Sec As Integer = SectionAt(MyN)
            If Sec < 0 OrElse Sec > WSEC.GetUpperBound(0) Then Exit Sub
            ' the hoop force of the base wall over the element's height, as in the wall check
            Dim Wres As WallResults = Nothing
            If P3.DesignSections IsNot Nothing Then
                For Each D As DesignSection In P3.DesignSections
                    If D IsNot Nothing AndAlso D.WallElements IsNot Nothing AndAlso D.WallElements.Contains(Me) Then Wres = D.Staging(Math.Max(0, WallIndex)).Wres : Exit For
                Next
            End If
            If Wres Is Nothing OrElse Wres.EL Is Nothing OrElse Wres.HoopI Is Nothing Then Exit Sub
            Dim HoopMin As Double = 0
            For i As Integer = 0 To Wres.EL.GetUpperBound(0)
                If Wres.EL(i) > Top + 0.000001 OrElse Wres.EL(i) < Bottom - 0.000001 Then Continue For
                HoopMin = Math.Min(HoopMin, Math.Min(Wres.HoopI(i, MyN), Wres.HoopJ(i, MyN)))
            Next
            Dim Emod As Double, Msg As Object = ""
            Dim T As Double = Math.Max(0, MOD_PARATIE.ReturnEffectiveWallAxisymThick(WSEC(Sec), Emod, True, L, Msg, MyWall, P3.GeneralInfo))
            Dim R As Double = (MyWall.X + ST.SurfaceR(0).X) / 2 - ST.SurfaceL(0).X
            Dim PCR As Double = MOD_Walls.HOOP_Buckling_Load(Emod, T, R, P3.GeneralInfo)
            If HoopMin < 0 Then
                FS_HoopBuck(MyN) = If(PCR > 0, PCR / Math.Abs(HoopMin), 0)
                HasFS_Buckling_Hoop(MyN) = True
                If S IsNot Nothing Then S.WriteMSG("Wall element " & Name & ": hoop buckling FS= " & Math.Round(FS_HoopBuck(MyN), 3))
            Else
                FS_HoopBuck(MyN) = 100
                HasFS_Buckling_Hoop(MyN) = False
            End If
        End Sub
    End Class

    ''' <summary>Adds an element to wall Windex from stage MyN on, at X from ELtop to ELbot.</summary>
    Public Sub AddNewWallElement(ByRef DS As DesignSection, ByVal Windex As Integer, ByVal MyN As Integer, ByVal X As Double, ByVal ELtop As Double, ByVal ELbot As Double)
        If DS Is Nothing Then Exit Sub
        Dim X0 As Double = X
        Dim E As New WallElement("Element " & (DS.WallElements.Count + 1), Windex, MyN, DS, X0, ELtop, ELbot)
        If Windex >= 0 AndAlso Windex < DS.Staging.Count Then E.PassSameWallSectionIndex(DS.Staging(Windex).MyWall, Nothing)
        DS.WallElements.Add(E)
    End Sub

    ''' <summary>Checks the elements (wall index, elevations, sections); problems are added to ErrMsg.</summary>
    Public Sub WallElementsIntegrityCheck(ByRef DS As DesignSection, ByRef ErrMsg As String, ByRef P3 As Project3D_Deep)
        If DS Is Nothing OrElse DS.WallElements Is Nothing Then Exit Sub
        Dim nSt As Integer = DS.GetNumberOfStages, nW As Integer = DS.GetNumberOfWalls
        Dim nSec As Integer = If(P3.WallSections Is Nothing, -1, P3.WallSections.GetUpperBound(0))
        For k As Integer = 0 To DS.WallElements.Count - 1
            Dim E As WallElement = DS.WallElements(k)
            If E.IsActive Is Nothing OrElse E.IsActive.GetUpperBound(0) <> nSt Then E.ResetStages(nSt)
            If E.WallIndex < 0 OrElse E.WallIndex > nW Then
                ErrMsg &= "Wall element " & E.Name & ": wall " & E.WallIndex & " does not exist; wall 0 is used." & vbCrLf
                E.WallIndex = 0
            End If
            If E.Bottom > E.Top Then
                Dim T As Double = E.Top : E.Top = E.Bottom : E.Bottom = T
                ErrMsg &= "Wall element " & E.Name & ": top and bottom were swapped." & vbCrLf
            End If
            E.L = E.Top - E.Bottom
            For i As Integer = 0 To nSt
                If E.WallProperty(i) < 0 OrElse E.WallProperty(i) > nSec Then
                    ErrMsg &= "Wall element " & E.Name & ", stage " & i & ": wall section " & E.WallProperty(i) & " does not exist; section 0 is used." & vbCrLf
                    E.WallProperty(i) = 0
                End If
            Next
        Next
    End Sub

    ''' <summary>Wall elements are analysed only by the beam methods: the classical (conventional) analysis ignores them.</summary>
    Public Sub WallElementClassicalWarning(ByRef DS As DesignSection)
        If DS Is Nothing OrElse DS.WallElements Is Nothing OrElse DS.WallElements.Count = 0 OrElse Not DS.UseConventional Then Exit Sub
        Dim Msg As String = "Wall elements are not considered by the classical (conventional) analysis; they are analysed with the beam on elastoplastic springs method."
        If DS.MyWarnings Is Nothing Then Exit Sub
        If DS.MyWarnings.Any(Function(W) W.Description = Msg) Then Exit Sub
        Dim NW As New Warning
        NW.Name = "Wall elements" : NW.Subject = "Wall elements" : NW.Description = Msg
        DS.MyWarnings.Add(NW)
    End Sub

    ''' <summary>Clears the results of all wall elements.</summary>
    Public Sub ResetWallElements(ByRef DS As DesignSection)
        If DS Is Nothing OrElse DS.WallElements Is Nothing Then Exit Sub
        For Each E As WallElement In DS.WallElements
            Dim nEL As Integer = If(E.EL Is Nothing, 0, E.EL.GetUpperBound(0))
            E.ResetResultElements(nEL, DS.GetNumberOfStages)
        Next
    End Sub

End Module
