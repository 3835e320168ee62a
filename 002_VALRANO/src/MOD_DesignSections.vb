Module MOD_DesignSections

    ''' <summary>Earth-thrust settings of the calculation (see ThrustMode_ApplySettingsToDS).</summary>
    Public ThrustModeAuto As Boolean = True
    Public ThrustUserMode As Integer
    Public Global_KaMethod As Integer
    Public Global_KpMethod As Integer

    ''' <summary>
    ''' Returns the index of the section that DSindex is linked to (its parent), or DSindex itself
    ''' when it is not linked.
    ''' </summary>
    Public Function GetMyDSparent(ByRef DS() As DesignSection, ByVal DSindex As Integer) As Integer
        If DS Is Nothing OrElse DSindex < 0 OrElse DSindex > DS.GetUpperBound(0) Then Return DSindex
        Dim D As DesignSection = DS(DSindex)
        If D IsNot Nothing AndAlso D.LinkToDesignSection AndAlso D.LinkIndex >= 0 AndAlso D.LinkIndex <= DS.GetUpperBound(0) AndAlso D.LinkIndex <> DSindex Then
            Return D.LinkIndex
        End If
        Return DSindex
    End Function

    ''' <summary>
    ''' Copies the parent's dimensions and settings (not its design approach, name or results) to
    ''' every section linked to it, so that the linked sections follow their parent. A section
    ''' with DoNotLinkAnalysisType keeps its own analysis type and surcharges.
    ''' </summary>
    Public Sub ExamineAllLinks(ByVal DSindex As Integer, ByRef DS() As DesignSection)
        If DS Is Nothing Then Exit Sub
        Dim iP As Integer = GetMyDSparent(DS, DSindex)
        If iP < 0 OrElse iP > DS.GetUpperBound(0) Then Exit Sub
        For Each k As Integer In DesignSection.ListOfLinkedDS(DS, iP)
            Dim Keep As Boolean = DS(k).DoNotLinkAnalysisType
            DS(iP).Copy_DesignSection(DS(k), True, True, True, True, True, True, False, False, False, False, Keep, Not Keep, True, MOD_3D_Project.Project3D)
            ResetCalculatedDesignSection(DS(k), False)
        Next
    End Sub

    ''' <summary>
    ''' Marks the section and all its stages as not calculated, so results are recalculated and
    ''' redrawn. With OptClearResults the stored results (warnings, other results, settlements)
    ''' are cleared as well.
    ''' </summary>
    Public Sub ResetCalculatedDesignSection(ByRef DS As DesignSection, Optional ByVal OptClearResults As Boolean = True)
        If DS Is Nothing Then Exit Sub
        DS.IsCalculated = False
        DS.UpdateBitmapsNow = True
        For Each H As MOD_StageHolders.StageHolder In DS.Staging
            For Each S As MOD_StageClass.Stage In H.S
                S.IsCalculated = False
                S.SpringIsCalculated = False
                S.FEM_IsCalculated = False
                S.FlowNetIsCalculated = False
                S.FShydIsCalculated = False
                S.SlopeStabIsCalculated = False
                S.CostIsCalculated = False
                S.FS_BasalIsCalculated = False
                S.Clough_IsCalculated = False
                S.EQ_IsCalculated = False
                S.AxialGeoIsCalculated = False
            Next
        Next
        If OptClearResults Then
            DS.MyWarnings.Clear()
            DS.ResetOtherResults()
            DS.TunnelSettlementResults.Clear()
            DS.FemSurfaceSettlementResults.Clear()
            DS.STRmax = 0
        End If
    End Sub
    ''' <summary>Resets every section (see the single-section form).</summary>
    Public Sub ResetCalculatedDesignSection(ByRef DS() As DesignSection, Optional ByVal OptClearResults As Boolean = True)
        If DS Is Nothing Then Exit Sub
        For i As Integer = 0 To DS.GetUpperBound(0)
            ResetCalculatedDesignSection(DS(i), OptClearResults)
        Next
    End Sub

    ''' <summary>Asks for the drawings of section DSindex (or of all sections with OptAll) to be redrawn.</summary>
    Public Sub UpdateBitmapsNow(ByRef DS() As DesignSection, ByVal OptAll As Boolean, ByVal DSindex As Integer)
        If DS Is Nothing Then Exit Sub
        For i As Integer = 0 To DS.GetUpperBound(0)
            If (OptAll OrElse i = DSindex) AndAlso DS(i) IsNot Nothing Then DS(i).UpdateBitmapsNow = True
        Next
    End Sub

    Private Function TextOf(ByVal sender As Object) As String
        If sender Is Nothing Then Return ""
        If TypeOf sender Is String Then Return DirectCast(sender, String)
        If TypeOf sender Is Control Then Return DirectCast(sender, Control).Text
        If TypeOf sender Is DataGridViewCell Then Return CStr(If(DirectCast(sender, DataGridViewCell).Value, ""))
        Return CStr(sender)
    End Function

    ''' <summary>
    ''' Checks a required numeric entry (a text box, a grid cell or the text itself) that must not
    ''' be negative; throws with the message to show otherwise.
    ''' </summary>
    Public Sub ValidatePositiveNumber(ByVal sender As Object)
        Dim T As String = TextOf(sender)
        If T.Length = 0 Then Throw New Exception("This is a required field")
        If Not IsNumeric(T) Then Throw New Exception("Enter a numeric value")
        If CDbl(T) < 0 Then Throw New Exception("Enter a positive value")
    End Sub

    ''' <summary>
    ''' Checks a numeric entry: an empty text box is set to 0; text that is not a number, or a
    ''' number outside MinValue..MaxValue, throws with the message to show.
    ''' </summary>
    Public Sub ValidateNumber(ByVal sender As Object, Optional ByVal MinValue As Double = Double.MinValue, Optional ByVal MaxValue As Double = Double.MaxValue, Optional ByVal UnitString As String = "")
        Dim T As String = TextOf(sender)
        If T.Length = 0 Then
            If TypeOf sender Is Control Then DirectCast(sender, Control).Text = "0"
            T = "0"
        End If
        If Not IsNumeric(T) Then Throw New Exception("Enter a numeric value")
        Dim V As Double = CDbl(T)
        If V < MinValue OrElse V > MaxValue Then
            Throw New Exception("Enter a value between " & MinValue & " and " & MaxValue & If(UnitString = "", "", " " & UnitString))
        End If
    End Sub

    ''' <summary>
    ''' A wall with several diaphragm (slab) sections along it: the others take the geometry of
    ''' the first (thickness, width, area, inertia), keeping their own reinforcement.
    ''' </summary>
    Public Sub PassMultipleDiaphragmProperties(ByRef W As MOD_Walls.Wall)
        If W.Diaphragm Is Nothing Then Exit Sub
        For m As Integer = 1 To W.Diaphragm.GetUpperBound(0)
            W.Diaphragm(m).H = W.Diaphragm(0).H
            W.Diaphragm(m).Bf = W.Diaphragm(0).Bf
            W.Diaphragm(m).A = W.Diaphragm(0).A
            W.Diaphragm(m).Ixx = W.Diaphragm(0).Ixx
        Next
    End Sub

    ''' <summary>
    ''' Appends a new design section in the project's units, with its boring and wall section set
    ''' to the first ones and its stage 0 on the default analysis methods (as the wizard gives a new
    ''' stage); with OptCopyFromCurrent it starts as a copy of the current section.
    ''' </summary>
    Public Sub ADD_DesignSectionEmpty(ByRef DS() As DesignSection, ByVal OptCopyFromCurrent As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim n As Integer = -1
        If DS IsNot Nothing Then n = DS.GetUpperBound(0)
        ReDim Preserve DS(n + 1)
        Dim D As New DesignSection
        If OptCopyFromCurrent AndAlso n >= 0 Then
            Dim iC As Integer = Math.Max(0, Math.Min(ModMain.nDesignSection, n))
            DS(iC).Copy_DesignSection(D, True, True, True, True, True, True, True, False, False, False, False, True, True, P3)
        Else
            D.ProjectInfo = P3.GeneralInfo
            D.MyInfo = P3.GeneralInfo
            D.ProjectInfo.Left = D.Staging(0).S(0).SurfaceL(0).X
            D.ProjectInfo.Right = D.Staging(0).S(0).SurfaceR(D.Staging(0).S(0).SurfaceR.GetUpperBound(0)).X
            D.ExamineWallBottomAndModelDimensions(P3)
            D.BoringIndex = Math.Max(0, Math.Min(D.BoringIndex, P3.Borings.Count - 1))
            D.Staging(0).S(0).SetDefaultStageMethods(D, 0, 0)
        End If
        D.Name = "Design Section " & (n + 2)
        D.LinkToDesignSection = False
        D.LinkIndex = -1
        DS(n + 1) = D
    End Sub

    ''' <summary>
    ''' Applies the earth-thrust settings to the section: every stage gets its active and passive
    ''' thrust calculators, and in user mode (ThrustModeAuto False) the driving pressure method
    ''' ThrustUserMode. With OptOnlyStage only stage MyN is changed. KaMethod and KpMethod are not
    ''' applied to the stages.
    ''' </summary>
    Public Sub ThrustMode_ApplySettingsToDS(ByRef DS As DesignSection, ByVal ThrustModeAuto As Boolean, ByVal ThrustUserMode As Integer, ByVal KaMethod As Integer, ByVal KpMethod As Integer, ByVal OptOnlyStage As Boolean, ByVal MyN As Integer)
        For w As Integer = 0 To DS.GetNumberOfWalls()
            For n As Integer = 0 To DS.GetNumberOfStages()
                If OptOnlyStage AndAlso n <> MyN Then Continue For
                Dim S As MOD_StageClass.Stage = DS.Staging(w).S(n)
                If S.ActiveCFS Is Nothing Then S.ActiveCFS = New ActivePassivePressureCalculator(DS.ProjectInfo)
                If S.PassiveCFS Is Nothing Then S.PassiveCFS = New ActivePassivePressureCalculator(DS.ProjectInfo, True)
                If Not ThrustModeAuto Then S.Drive_PressureMethod = ThrustUserMode
            Next
        Next
    End Sub

    ''' <summary>
    ''' For a dead-man (anchor) wall the toe safety factor of the anchor wall is the ratio of the
    ''' passive to the active resultant on it; the lowest over the stages is reported in MyStr
    ''' (lines start with TabStr) and, with OptShowMessages, shown when below 1.
    ''' </summary>
    Public Sub ExamineDeadManWallSafetyFactors(ByRef DS As DesignSection, ByVal OptRecord As Boolean, ByRef MyB As MOD_BoringClass.Boring, ByVal CodeCounter As Integer, ByVal MyN As Integer,
                                               ByRef MyStr As String, ByRef TabStr As String, ByVal OptShowMessages As Boolean, ByVal OptAllStages As Boolean, ByRef MySoils() As MODsoils.Soil, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        If DS.GetNumberOfWalls() < 1 Then Exit Sub
        For w As Integer = 1 To DS.GetNumberOfWalls()
            Dim FSmin As Double = Double.MaxValue
            Dim iMin As Integer = -1
            For n As Integer = 0 To DS.GetNumberOfStages()
                If Not OptAllStages AndAlso n <> MyN Then Continue For
                Dim S As MOD_StageClass.Stage = DS.Staging(w).S(n)
                If Not DS.WallIsActive(n, w) Then Continue For
                If S.ToeFS > 0 AndAlso S.ToeFS < FSmin Then FSmin = S.ToeFS : iMin = n
            Next
            If iMin < 0 Then Continue For
            Dim Line As String = TabStr & "Wall " & w & " (" & DS.Staging(w).MyWall.Name & "): minimum toe safety factor " & Math.Round(FSmin, 2) & " at stage " & iMin
            If OptRecord Then MyStr &= Line & vbCrLf
            If OptShowMessages AndAlso FSmin < 1 Then MsgBox(Line, MsgBoxStyle.Exclamation)
        Next
    End Sub

    ''' <summary>A support carries no reaction in the stages in which it is not active.</summary>
    Public Sub ResetSupportInactiveReactions(ByRef DS As DesignSection)
        For Each SP As MOD_Supports.Support In DS.Supports
            If SP.IsActive Is Nothing OrElse SP.Fx Is Nothing Then Continue For
            For n As Integer = 0 To Math.Min(SP.IsActive.GetUpperBound(0), SP.Fx.GetUpperBound(0))
                If Not SP.IsActive(n) Then SP.Fx(n) = 0
            Next
        Next
    End Sub

    ''' <summary>Envelopes over all stages: of the wall results (each standing wall) and of the support reactions.</summary>
    Public Sub CalculateEnvelopes(ByRef DS As DesignSection, ByVal OptWalls As Boolean, ByVal OptSupports As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        If OptWalls Then
            For w As Integer = 0 To DS.GetNumberOfWalls()
                Dim Stands As Boolean = False
                For n As Integer = 0 To DS.GetNumberOfStages()
                    If DS.WallIsActive(n, w) Then Stands = True
                Next
                If Not Stands Then Continue For
                Dim WI As Integer = w
                MOD_DeepCalculator.DeepCalculator.Calculate_Menvelope(DS.Staging(w).Wres, DS, True, False, DS.Staging(w).S, DS.GetWallSection(w, P3), MyScratch, WI, P3)
            Next
        End If
        If OptSupports Then Calculate_RsupportEnvelopes(DS.Supports, DS, MyScratch)
    End Sub

    ''' <summary>The section is calculated when every stage of every wall is.</summary>
    Public Sub Examine_CalculationStateDesignSection(ByRef DS As DesignSection)
        Dim AllDone As Boolean = True
        For Each H As MOD_StageHolders.StageHolder In DS.Staging
            For Each S As MOD_StageClass.Stage In H.S
                If Not S.IsCalculated Then AllDone = False
            Next
        Next
        DS.IsCalculated = AllDone
    End Sub

    ''' <summary>
    ''' Global slope stability of every stage that asks for it (AnalyzeSlopeStability), or of the
    ''' last stage only with OptOnlyLastStage: trial slip surfaces run from entry points behind the
    ''' wall to exit points in front of it (the search limits of the section's slope search, or
    ''' the model's ground on either side when those are not set), each is analysed by the
    ''' program's slope analysis (CriticalFailureSearch), and the one with the lowest safety
    ''' factor is kept in the stage (SlopeSur, SlopeS.FSrot).
    ''' </summary>
    Public Sub CalculateSlopeDS(ByRef DS As DesignSection, ByRef TXT_Up As TextBox, ByRef MySoils() As MODsoils.Soil, ByRef TheCode As MOD_SoilCodes.General_SoilCode, ByRef MyFRM As FormMainNew,
                                ByRef MyScratch As ScratchWriter, ByVal OptOnlyLastStage As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Const nTrial As Integer = 4
        Dim SS As MOD_SlopeStabl.SlopeSearch = DS.SlopeSR(0)
        If SS Is Nothing Then Exit Sub
        Dim MyB As MOD_BoringClass.Boring = P3.Borings(DS.BoringIndex)
        Dim Wall As MOD_WallTemplate.WallInstance = DS.Staging(0).MyWall
        Dim XLmin As Double = SS.AUTO_XLmin, XLmax As Double = SS.AUTO_XLmax
        Dim XRmin As Double = SS.AUTO_XRmin, XRmax As Double = SS.AUTO_XRmax
        If XLmax <= XLmin Then XLmin = DS.ProjectInfo.Left : XLmax = Wall.X
        If XRmax <= XRmin Then XRmin = Wall.X + Wall.W() : XRmax = DS.ProjectInfo.Right
        Dim nP As Integer = Math.Max(SS.AUTO_nP, 3)
        Dim DrSide As Integer = -1
        Dim Windex As Integer = 0
        Dim Y3min As Double = 0, Y3max As Double = 0
        Dim Zero As Double = 0
        Dim NoTensionCrack As Boolean = False
        For n As Integer = If(OptOnlyLastStage, DS.GetNumberOfStages(), 0) To DS.GetNumberOfStages()
            Dim S As MOD_StageClass.Stage = DS.Staging(0).S(n)
            If Not S.AnalyzeSlopeStability Then Continue For
            S.SlopeStabIsCalculated = False
            Dim Code As New MOD_SoilCodes.General_SoilCode
            ReDim Code.S(0)
            DS.Return_TempUserCode(n, DS.Return_CurrentUserSoilCode(), Code)
            Dim Xg() As Double = Nothing, Zg() As Double = Nothing
            Dim Ground As New ModBorings.SurfaceLine
            Ground.SetGroundSurfaceArray(n, DS, Xg, Zg, True)
            Dim Best As CriticalFailureSearch = Nothing
            Dim FSmin As Double = Double.MaxValue
            For i As Integer = 0 To nTrial
                For j As Integer = 0 To nTrial
                    Dim XL As Double = XLmin + (XLmax - XLmin) * i / nTrial
                    Dim XR As Double = XRmin + (XRmax - XRmin) * j / nTrial
                    Dim C As New CriticalFailureSearch
                    Dim Trial As New ModBorings.SurfaceLine
                    If Not C.GenerateReasonableTrialCustomSurface(n, DS, XL, XR, Trial, nP, DrSide, Code, MyB, MySoils, SS, NoTensionCrack, P3) Then Continue For
                    Dim SLP As New MOD_SlopeStabl.SlopePoint
                    Dim R As Double = 0
                    C.AnalyzeSlopeStabilityCaseSoilOnly(n, DS, Code, DrSide, MyB, MySoils, SS, SLP, R, Windex, 0, Xg, Zg, DS.UseCustomLineMode, Trial, False, Y3min, Y3max, True, False, Zero, Zero, Zero, Zero, MyScratch, False, P3)
                    If C.FSrotExists AndAlso C.FSrot < FSmin Then FSmin = C.FSrot : Best = C
                Next
            Next
            If Best Is Nothing Then Continue For
            S.SlopeSur = Best
            If S.SlopeS Is Nothing Then S.SlopeS = New MOD_SlopeStabl.SlopeSurface
            S.SlopeS.FSrot = FSmin
            S.SlopeS.FSrotExists = True
            S.SlopeStabIsCalculated = True
            Dim Msg As String = "Stage " & n & ": slope stability safety factor " & Math.Round(FSmin, 3) & vbCrLf
            Update_TXTbox(TXT_Up, Msg)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Msg)
        Next
    End Sub

    ''' <summary>
    ''' Ground movements behind the walls from their computed deflections, for every stage that
    ''' asks for settlements (SETTL_Calc) or for Clough's estimate (Clough_Calculate). The largest
    ''' wall deflection gives DX_Clough. The area of the deflection curve (the volume the wall
    ''' has moved, per unit length) is taken up by a settlement trough that falls linearly from
    ''' the wall to zero at twice the excavation height H (Clough and O'Rourke, sands and stiff
    ''' clays), so its largest settlement at the wall is that volume over H. SETTL_xy holds the
    ''' points of the trough on the retained ground, SETTL_dv their settlements and SETTL_dH their
    ''' horizontal movements (the wall-top deflection falling off in the same way).
    ''' </summary>
    Public Sub CalculateCloughAndSettlements(ByRef DS As DesignSection, ByRef TXT_Up As TextBox, ByRef MySoils() As MODsoils.Soil, ByRef TheCode As MOD_SoilCodes.General_SoilCode, ByRef TabStr As String,
                                             ByRef SprByDir As String, ByVal DSindex As Integer, ByRef MyScratch As ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Const nPts As Integer = 20
        For w As Integer = 0 To DS.GetNumberOfWalls()
            Dim Wr As MOD_WallTemplate.WallResults = DS.Staging(w).Wres
            If Wr.dx Is Nothing OrElse Wr.EL Is Nothing Then Continue For
            ' The retained side is the left of wall 0 and the right of the other walls.
            Dim Side As Integer = If(w = 0, -1, 1)
            For n As Integer = 0 To DS.GetNumberOfStages()
                Dim S As MOD_StageClass.Stage = DS.Staging(w).S(n)
                If Not (S.SETTL_Calc OrElse S.Clough_Calculate) Then Continue For
                If n > Wr.dx.GetUpperBound(1) OrElse Not DS.WallIsActive(n, w) Then Continue For
                Dim H As Double = S.GetExcavationHeight()
                Dim DXmax As Double = 0, Vol As Double = 0
                Dim iTop As Integer = 0
                Dim Ytop As Double = Double.MinValue
                For i As Integer = 0 To Math.Min(Wr.EL.GetUpperBound(0), Wr.dx.GetUpperBound(0))
                    DXmax = Math.Max(DXmax, Math.Abs(Wr.dx(i, n)))
                    If Wr.EL(i) > Ytop Then Ytop = Wr.EL(i) : iTop = i
                    If i > 0 Then Vol += 0.5 * (Math.Abs(Wr.dx(i, n)) + Math.Abs(Wr.dx(i - 1, n))) * Math.Abs(Wr.EL(i) - Wr.EL(i - 1))
                Next
                S.DX_Clough = DXmax
                If S.Clough_Calculate Then S.Clough_IsCalculated = True
                If Not S.SETTL_Calc OrElse H <= 0 Then Continue For
                Dim DVmax As Double = Vol / H
                Dim DHtop As Double = Math.Abs(Wr.dx(iTop, n))
                Dim X0 As Double = If(Side < 0, DS.Staging(w).MyWall.X, DS.Staging(w).MyWall.X + DS.Staging(w).MyWall.W())
                Dim Yg As Double = If(Side < 0, S.GetSurfaceELleft(), S.GetSurfaceELright())
                S.SETTL_nD = nPts
                ReDim S.SETTL_xy(nPts), S.SETTL_dv(nPts), S.SETTL_dH(nPts)
                For k As Integer = 0 To nPts
                    Dim d As Double = 2 * H * k / nPts
                    S.SETTL_xy(k).X = X0 + Side * d
                    S.SETTL_xy(k).Y = Yg
                    S.SETTL_dv(k) = DVmax * (1 - d / (2 * H))
                    S.SETTL_dH(k) = DHtop * (1 - d / (2 * H))
                Next
                S.SETTL_Dvsmax = DVmax
                S.SETTL_Max = DVmax
                S.SETTL_Min = 0
                S.SETTL_Calculated = True
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(TabStr & "Wall " & w & ", stage " & n & ": max deflection " & Math.Round(DXmax, 4) & ", max settlement " & Math.Round(DVmax, 4))
            Next
        Next
    End Sub

End Module
