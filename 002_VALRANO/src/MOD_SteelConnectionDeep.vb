''' <summary>
''' Checks and sizes welded connections where a strut meets a wale, or one wale meets another,
''' across every stage of a 3D frame of struts and wales. The PerformCalculationsForAllStages entry
''' points dispatch by connection type. They build one SteelConnectionDeepResults for each stage in
''' which both members are active, and fold those results into maximum ratios stored on the
''' connection instance. The Optimize functions read the stored results to pick the governing stage,
''' round weld sizes up, size or remove stiffeners and stub welds, then rerun every stage so the
''' stored maxima match the new geometry, and return messages for the user. Three Shared minimum
''' weld sizes act as global settings written to and read from XML.
''' </summary>
Module MOD_SteelConnectionDeep
    ''' <summary>
    ''' All members are Shared, so the weld minimums and calculations here apply to whichever
    ''' connection instance is passed in rather than to state held by an object of this class.
    ''' </summary>
    Public Class SteelConnectionDeepCalculator
        ''' <summary>
        ''' Smallest fillet size in inches for strut-to-wale and wale-to-wale welds; both optimizers
        ''' use it as the floor for CI.BaseWeld, and OptimizeStubConnectorWeld starts its search
        ''' from it.
        ''' </summary>
        Public Shared MinStrutWeldSizeInches As Double = 0.1875
        ''' <summary>
        ''' Minimum weld size for stub-to-waler connection welds inches (default=0.25" w/ fillet)
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared MinConnectorWeldSizeInches As Double = 0.25
        ''' <summary>
        ''' Minimum weld size for section to baseplate connections, inches (default-0.1875 fillet)
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared MinBasePlateWeldSizeInches As Double = 0.1875
        ''' <summary>
        ''' The three sizes are Shared, so they apply to every connection. They are written with the
        ''' invariant culture's decimal separator.
        ''' </summary>
        Public Shared Sub SaveToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            ' ReadXML receives the child nodes of this element and matches them by local name, so
            ' the order of the three size elements is not relied on when reading.
            w.WriteStartElement("SteelConnectionDeepOptimization")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("MinStrutWeldSizeInches", MinStrutWeldSizeInches.ToString(Globalization.CultureInfo.InvariantCulture))
            w.WriteElementString("MinConnectorWeldSizeInches", MinConnectorWeldSizeInches.ToString(Globalization.CultureInfo.InvariantCulture))
            w.WriteElementString("MinBasePlateWeldSizeInches", MinBasePlateWeldSizeInches.ToString(Globalization.CultureInfo.InvariantCulture))
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Expects the child node list of the element written by SaveToXML, not the element itself.
        ''' </summary>
        Public Shared Sub ReadXML(ByRef wl As System.Xml.XmlNodeList)

            For Each wn As Xml.XmlNode In wl

                Select Case wn.LocalName

                    Case "MinStrutWeldSizeInches"
                        ' Values are parsed with the invariant culture first, then with the
                        ' current culture. Elements that are absent
                        ' keep their current values, and unknown names are ignored.
                        MinStrutWeldSizeInches = ReadWeldSize(wn.InnerText)
                    Case "MinConnectorWeldSizeInches"
                        MinConnectorWeldSizeInches = ReadWeldSize(wn.InnerText)
                    Case "MinBasePlateWeldSizeInches"
                        MinBasePlateWeldSizeInches = ReadWeldSize(wn.InnerText)
                End Select
            Next

        End Sub
        Private Shared Function ReadWeldSize(ByVal s As String) As Double
            Dim v As Double
            If Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, v) Then Return v
            ' CDbl throws an InvalidCastException when the text is not numeric in the current
            ' culture, which stops ReadXML with any earlier elements in the list already applied.
            Return CDbl(s)
        End Function
        ''' <summary>
        ''' Runs the per-stage checks for every connection in the project; when the global
        ''' EnableSteelConnections flag is off, nothing runs and each connection keeps whatever
        ''' results it had.
        ''' </summary>
        Public Shared Sub PerformCalculationsForAllStages(ByRef P3 As Project3D_Deep)
            If EnableSteelConnections = False Then Exit Sub
            For Each CI In P3.SteelConnections
                PerformCalculationsForAllStages(CI, P3)
            Next
        End Sub
        ''' <summary>
        ''' Dispatches on STRUT_TAG_TYPE: 0 treats STRUT_TAG as a strut and 1 as a second wale
        ''' segment, while other values leave CI untouched. Unlike the project-level overload it
        ''' does not test EnableSteelConnections, which is why the optimizers can call it directly
        ''' for their final recheck.
        ''' </summary>
        Public Shared Sub PerformCalculationsForAllStages(ByRef CI As MOD_SteelConnectionInstance.SteelConnectionInstance, ByRef P3 As Project3D_Deep)
            Select Case CI.STRUT_TAG_TYPE
                Case 0
                    PerformCalculationsForAllStagesStrut(CI, P3)
                Case 1
                    PerformCalculationsForAllStagesWaler(CI, P3)
            End Select

        End Sub
        ''' <summary>
        ''' Recomputes strut-to-wale results for every stage and stores them in CI.RES, together
        ''' with maxima over those stages. The reset runs before the tag lookup, so a connection
        ''' whose wale or strut tag is not found ends with an empty RES list and zeroed maxima.
        ''' </summary>
        Public Shared Sub PerformCalculationsForAllStagesStrut(ByRef CI As MOD_SteelConnectionInstance.SteelConnectionInstance, ByRef P3 As Project3D_Deep)
            CI.RES.Clear()
            CI.StiffenersRequired = False
            CI.WeldStressMax = 0
            CI.StiffenersOK = True
            CI.StiffenerCheckMax = 0
            CI.WeldStressRatioMax = 0
            CI.BaseWeldRatioMax = 0
            CI.ConnectorWeldStressCheckMax = 0
            CI.ConnectorAxialShearStressCheckMax = 0
            CI.ConnectorAxialMemberStressCheckMax = 0
            ' Mode 3 (load per plate, per the note in PerformCalculationsForStage) is used for
            ' routine checking; the optimizer reruns only the governing stage with mode 2.
            Dim MyStiffenerDesignMode As Integer = 3
            Dim WL As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, CI.WALER_TAG)
            Dim S3 As Strut3DD = Strut3DD.ReturnFromTag(P3.Struts3D, CI.STRUT_TAG)
            If WL Is Nothing = True Then Exit Sub
            If S3 Is Nothing = True Then Exit Sub
            ' Stage indices run from 0 to the smaller of the two upper bounds, so neither the wale
            ' result array nor the strut activity array is read past its end.
            Dim nStageWL As Integer = WL.MyWaler.RES.GetUpperBound(0)
            Dim nStageST As Integer = S3.IsActive.GetUpperBound(0)
            Dim nStageMax As Integer = Math.Min(nStageWL, nStageST)
            Dim UseWaleN1 As Boolean = True
            ' For a Type1 strut that uses wale N2, a connection whose waler is that N2 segment
            ' belongs to the strut's end rather than its start; UseWaleN1 is passed on as the
            ' IsAtStart argument of the stage calculation.
            If S3.GENERALTYPE = GT_.Type1 Then
                If S3.UseWaleN2 = True Then
                    If CI.WALER_TAG = P3.WaleSegments(S3.WL2_Index).Tag Then
                        UseWaleN1 = False
                    End If
                End If
            End If
            ' The design section comes from the first wall perimeter, with its index clamped into
            ' the DesignSections bounds: an index of 7 with sections 0 to 4 reads section 4, and a
            ' negative one reads section 0. The same section serves every stage.
            Dim myDSindex As Integer = P3.WallPerimeters(0).DS_Index
            myDSindex = Math.Max(Math.Min(myDSindex, P3.DesignSections.GetUpperBound(0)), 0)
            Dim DS As DesignSection = P3.DesignSections(myDSindex)
            Dim SteelDesignCodeIndex As Integer = 4
            ' A connector beam with no yield strength set takes Ft(0) of the strut's steel
            ' material; the value is written back into CI, so later runs see it already filled.
            If CI.ConnectorBeam.Fy = 0 Then
                CI.ConnectorBeam.Fy = P3.Steel(P3.Struts(S3.SP_Index).SteelMatIndex).Ft(0)
            End If
            For iStage As Integer = 0 To nStageMax

                ' A stage is evaluated only when both the wale and the strut are active in it;
                ' skipped stages get no entry in CI.RES, which is why lookups by stage number can
                ' return Nothing.
                If WL.IsActive(iStage) = True And S3.IsActive(iStage) = True Then

                    Dim RES As New SteelConnectionDeepResults
                    RES.Stage = iStage
                    ' With a service-level steel code the loads are not factored (FS = 1) and
                    ' design code index 3 replaces 4; because DS is fixed for the whole loop, the
                    ' switch is the same for every stage.
                    Dim FS As Double = WL.GetFS_Structural(iStage, DS)
                    If MOD_SteelCodes.SteelCodes(DS.MySteelCode).IsService = True Then
                        FS = 1
                        SteelDesignCodeIndex = 3
                    End If
                    ' Routine check with the connection's current welds and stiffeners; RES is
                    ' filled in place and read right after the call.
                    PerformCalculationsForStage(iStage, CI, WL, S3, UseWaleN1, RES, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, FS, MyStiffenerDesignMode, SteelDesignCodeIndex, P3)

                    ' A single weld of Type 0 is given the weld length computed for this stage, so
                    ' after the loop it holds the length from the last active stage.
                    If CI.StrutWelds.Count = 1 Then

                        If CI.StrutWelds(0).Type = 0 Then
                            CI.StrutWelds(0).L = RES.RES.WeldsLength
                        End If
                    ElseIf CI.StrutWelds.Count = 0 Then
                        iStage = iStage
                    End If

                    ' Every evaluated stage is kept, and the maxima are running values over those
                    ' stages; weld ratios of 0.6, 1.1 and 0.9 in three stages leave
                    ' WeldStressRatioMax at 1.1.
                    CI.RES.Add(RES)
                    If RES.RES.StiffSummary.StiffenersRequired = 1 Then
                        CI.StiffenersRequired = True
                    End If
                    CI.WeldStressMax = Math.Max(CI.WeldStressMax, RES.RES.WeldsStressMax)
                    CI.WeldStressRatioMax = Math.Max(CI.WeldStressRatioMax, RES.RES.WeldsStressRatio)
                    CI.BaseWeldRatioMax = Math.Max(CI.BaseWeldRatioMax, RES.RES.BasePlateRes.WeldStressRatio)
                    CI.StiffenerCheckMax = Math.Max(CI.StiffenerCheckMax, RES.RES.StiffStageSummary.StressCheck)
                    CI.ConnectorWeldStressCheckMax = Math.Max(CI.ConnectorWeldStressCheckMax, RES.RES.Stub_WeldResistanceStressCheck)
                    CI.ConnectorAxialShearStressCheckMax = Math.Max(CI.ConnectorAxialShearStressCheckMax, RES.RES.Stub_AxialShearStrengthCheck)
                    CI.ConnectorAxialMemberStressCheckMax = Math.Max(CI.ConnectorAxialMemberStressCheckMax, RES.RES.Stub_AxialMemberStressCheck)

                    ' Plate adequacy is tested only once some stage has required stiffeners; from
                    ' then on, any stage whose stiffener summary is not OK clears StiffenersOK,
                    ' and nothing in this run sets it back to True.
                    If CI.StiffenersRequired = True Then
                        If RES.RES.StiffSummary.OK = False Then CI.StiffenersOK = False
                    End If

                End If
            Next


        End Sub
        ''' <summary>
        ''' 2-3-24 updated after strut-to-waler function
        ''' </summary>
        ''' <param name="CI"></param>
        ''' <param name="P3"></param>
        Public Shared Sub PerformCalculationsForAllStagesWaler(ByRef CI As MOD_SteelConnectionInstance.SteelConnectionInstance, ByRef P3 As Project3D_Deep)
            ' Same flow as the strut version, but STRUT_TAG names a second wale segment (S3), and
            ' stage results come from PerformCalculationsForStageWaler. BaseWeldRatioMax and the
            ' connector weld and shear maxima are reset to 0 and are not raised in the loop.
            CI.RES.Clear()
            CI.StiffenersRequired = False
            CI.WeldStressMax = 0
            CI.StiffenersOK = True
            CI.StiffenerCheckMax = 0
            CI.WeldStressRatioMax = 0
            CI.BaseWeldRatioMax = 0
            CI.ConnectorWeldStressCheckMax = 0
            CI.ConnectorAxialShearStressCheckMax = 0
            Dim MyStiffenerDesignMode As Integer = 3
            Dim WL As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, CI.WALER_TAG)
            Dim S3 As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, CI.STRUT_TAG)
            If WL Is Nothing = True Then Exit Sub
            If S3 Is Nothing = True Then Exit Sub
            Dim nStageWL As Integer = WL.MyWaler.RES.GetUpperBound(0)
            Dim nStageST As Integer = S3.IsActive.GetUpperBound(0)
            Dim nStageMax As Integer = Math.Min(nStageWL, nStageST)
            Dim UseWaleN1 As Boolean = True
            ' When the two wales meet at W2's plan end nodes, the calculation uses S3's end
            ' instead of its start, because UseWaleN1 becomes the IsAtStart argument.
            If WL.WalesMatchW2PlanNodesOnEnd(S3) = True Then
                'wale elements match at this connection
                UseWaleN1 = False
            End If
            Dim myDSindex As Integer = P3.WallPerimeters(0).DS_Index
            myDSindex = Math.Max(Math.Min(myDSindex, P3.DesignSections.GetUpperBound(0)), 0)
            Dim DS As DesignSection = P3.DesignSections(myDSindex)
            Dim SteelDesignCodeIndex As Integer = 4

            For iStage As Integer = 0 To nStageMax

                If WL.IsActive(iStage) = True And S3.IsActive(iStage) = True Then
                    Dim RES As New SteelConnectionDeepResults
                    RES.Stage = iStage
                    ' The factor and code switch follow the same rule as in the strut loop; the
                    ' design section is the same clamped section from the first wall perimeter.
                    Dim FS As Double = WL.GetFS_Structural(iStage, DS)
                    If MOD_SteelCodes.SteelCodes(DS.MySteelCode).IsService = True Then
                        FS = 1
                        SteelDesignCodeIndex = 3
                    End If
                    PerformCalculationsForStageWaler(iStage, CI, WL, S3, UseWaleN1, RES, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, FS, MyStiffenerDesignMode, SteelDesignCodeIndex, P3)
                    If RES.RES.WeldsStressRatio > 1 Then
                        iStage = iStage
                    End If

                    CI.RES.Add(RES)
                    If RES.RES.StiffSummary.StiffenersRequired = 1 Then
                        CI.StiffenersRequired = True
                    End If
                    CI.WeldStressMax = Math.Max(CI.WeldStressMax, RES.RES.WeldsStressMax)
                    CI.WeldStressRatioMax = Math.Max(CI.WeldStressRatioMax, RES.RES.WeldsStressRatio)
                    CI.StiffenerCheckMax = Math.Max(CI.StiffenerCheckMax, RES.RES.StiffStageSummary.StressCheck)
                    If CI.StiffenersRequired = True Then
                        If RES.RES.StiffSummary.OK = False Then CI.StiffenersOK = False
                    End If

                End If
            Next


        End Sub
        ''' <summary>
        ''' Run the optimization process for all connections,
        ''' Only call this function after running 3D frame 
        ''' </summary>
        ''' <param name="CL"></param>
        ''' <param name="P3"></param>
        ''' <remarks></remarks>
        Public Shared Function OptimizeAllConnections(ByRef CL As List(Of MOD_SteelConnectionInstance.SteelConnectionInstance), ByRef P3 As Project3D_Deep) As List(Of String)
            Dim outList As New List(Of String)
            For Each ci In CL
                ' OptimizeConnection returns Nothing when
                ' connections are disabled, the type is neither 0 nor 1, or a wale or strut tag is
                ' not found. Such connections add no messages.
                Dim ciOut As List(Of String) = OptimizeConnection(ci, P3)
                If ciOut IsNot Nothing Then outList.AddRange(ciOut)
            Next
            ' Messages from all connections are joined in list order, without a label naming the
            ' connection they came from.
            Return outList
        End Function
        ''' <summary>
        ''' Run optimization process for a SINGLE instance
        ''' </summary>
        ''' <param name="CI"></param>
        ''' <param name="P3"></param>
        ''' <remarks></remarks>
        Public Shared Function OptimizeConnection(ByRef CI As MOD_SteelConnectionInstance.SteelConnectionInstance, ByRef P3 As Project3D_Deep) As List(Of String)
            ' Returns Nothing rather than an empty list when connections are disabled, which
            ' OptimizeAllConnections treats as no messages.
            If EnableSteelConnections = False Then Return Nothing
            'Runs optimized calculation for ALL stages
            'STEP 1, weld size
            'add stiffeners if required
            'at each step, run through ALL stages to find maximum for EACH substep


            Select Case CI.STRUT_TAG_TYPE
                Case 0 'connect strut to wale
                    Return OptimizeConnectionStrutToWaler(CI, P3)
                Case 1 'connect wale to wale
                    Return OptimizeConnectionWalerToWaler(CI, P3)
            End Select
            Return Nothing
        End Function
        ''' <summary>
        ''' Sizes the strut-to-wale connection in four steps: the base weld from the stage with the
        ''' highest weld stress ratio, stiffeners from the stage with the highest plate stress
        ''' check, the connector-stub weld, then a full recheck of all stages. Results already in
        ''' CI.RES are reused; they are computed here only when CI.RES is empty and the 3D frame has
        ''' been calculated.
        ''' </summary>
        Public Shared Function OptimizeConnectionStrutToWaler(ByRef CI As MOD_SteelConnectionInstance.SteelConnectionInstance, ByRef P3 As Project3D_Deep) As List(Of String)
            ' A non-empty CI.RES is used as it stands, whatever earlier run produced it; only an
            ' empty list triggers a recalculation or the not-analysed message.
            If CI.RES.Count = 0 Then
                If P3.Frame3DisCalculated = True Then
                    PerformCalculationsForAllStagesStrut(CI, P3)
                Else
                    Dim outList2 As New List(Of String)
                    outList2.Add("Connection cannot be optimized because 3D frame analysis is not performed")
                    Return outList2
                End If
            End If
            Dim WL As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, CI.WALER_TAG)
            Dim S3 As Strut3DD = Strut3DD.ReturnFromTag(P3.Struts3D, CI.STRUT_TAG)
            If WL Is Nothing = True Then Return Nothing
            If S3 Is Nothing = True Then Return Nothing
            Dim nStageWL As Integer = WL.MyWaler.RES.GetUpperBound(0)
            Dim nStageST As Integer = S3.IsActive.GetUpperBound(0)
            Dim Nodes As New List(Of NODE)
            ' Node 0 of the strut's end nodes marks the connected end; below it is switched to
            ' node 1 when the strut meets this wale at its N2 end.
            Nodes = S3.GetStartEndNodes(0, P3.NODES, P3.GeneralInfo, P3.WaleSegments, False, P3, False, False)
            Dim NTieAtConnection As NODE = Nodes.Item(0)
            Dim nStageMax As Integer = Math.Min(nStageWL, nStageST)
            Dim UseWaleN1 As Boolean = True
            Dim outList As New List(Of String)
            'strut connects ONLY to wale N2
            If S3.GENERALTYPE = GT_.Type1 Then
                If S3.UseWaleN2 = True Then
                    If CI.WALER_TAG = P3.WaleSegments(S3.WL2_Index).Tag Then
                        UseWaleN1 = False
                        NTieAtConnection = Nodes.Item(1)
                    End If
                End If
            End If
            ' Only ratios above 0 count, so if every stored ratio is 0 the weld step is skipped.
            ' MaxWeldSize collects TweldsMin only from stages that set a new highest ratio: ratios
            ' 0.5, 0.8, 0.7 with TweldsMin 0.20, 0.25, 0.30 give 0.25, because the third stage
            ' does not beat 0.8.
            Dim iMyStageMaxLoad As Integer = -1
            Dim MaxLoadRatioAtConnection As Double = 0
            Dim MaxWeldSize As Double
            For iStage = 0 To nStageMax
                If WL.IsActive(iStage) = True And S3.IsActive(iStage) = True Then
                    ' Returns Nothing for a stage with no stored entry, which happens when CI.RES
                    ' came from a run in which different stages were active.
                    Dim RES As SteelConnectionDeepResults = SteelConnectionDeepResults.ReturnBasedOnStageNumber(CI.RES, iStage)
                    If RES IsNot Nothing Then
                        If RES.RES.WeldsStressRatio > MaxLoadRatioAtConnection Then
                            iMyStageMaxLoad = iStage
                            MaxLoadRatioAtConnection = RES.RES.WeldsStressRatio
                            MaxWeldSize = Math.Max(MaxWeldSize, RES.RES.TweldsMin)
                        End If
                    End If
                End If
            Next

            If iMyStageMaxLoad >= 0 Then
                ' The inch minimum is multiplied by ConvLD, divided by 12, and rounded to RoundDX
                ' + 1 decimals before being compared with the computed size.
                Dim MinWStrutsWeldSets As Double = Math.Round(((MinStrutWeldSizeInches * P3.GeneralInfo.ConvLD) / 12), P3.GeneralInfo.RoundDX + 1)
                ' The required size is rounded up to the next 1/16 in step before the minimum is
                ' applied. Every strut weld then receives that one thickness, so all strut welds
                ' at the connection share a size.
                MaxWeldSize = ReturnRoundedWeldSize(MaxWeldSize, P3.GeneralInfo)
                CI.BaseWeld = Math.Max(MaxWeldSize, MinWStrutsWeldSets)
                For Each w As Weld In CI.StrutWelds
                    w.t = CI.BaseWeld
                Next
                ' Weld paths are regenerated because the thickness changed;
                ' SetWeldDrawingPathsPlan at the end refreshes them again after the stiffener and
                ' stub steps.
                SteelConnectionGenerator.SetWeldDrawingPathsPlanFull(CI, S3, WL, UseWaleN1, P3.GeneralInfo, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, NTieAtConnection, P3)

                ' The size is joined to the text unrounded and formatted with the current culture.
                outList.Add("Weld size:" & CI.BaseWeld & " " & P3.GeneralInfo.UnitD)
            End If

            'OPTION, if base plates are not practical to be the maximum values for each stage,
            'then determine values for each one, if possible-optimize all values for stage
            If CI.StiffenersRequired = True Then
                Dim iMyStageMaxLoadStiffeners As Integer = -1
                Dim MaxLoadRatioStiffAtConnection As Double = 0
                For iStage = 0 To nStageMax
                    If WL.IsActive(iStage) = True And S3.IsActive(iStage) = True Then
                        Dim RES As SteelConnectionDeepResults = SteelConnectionDeepResults.ReturnBasedOnStageNumber(CI.RES, iStage)
                        If RES IsNot Nothing AndAlso RES.RES.StiffStageSummary.StressCheckPlates > MaxLoadRatioStiffAtConnection Then
                            iMyStageMaxLoadStiffeners = iStage
                            MaxLoadRatioStiffAtConnection = RES.RES.StiffStageSummary.StressCheckPlates
                        End If
                    End If
                Next
                If iMyStageMaxLoadStiffeners >= 0 And MaxLoadRatioStiffAtConnection > 0 Then
                    Dim RESstiff As New SteelConnectionDeepResults
                    RESstiff.Stage = iMyStageMaxLoadStiffeners
                    Dim myDSindex As Integer = P3.WallPerimeters(0).DS_Index
                    myDSindex = Math.Max(Math.Min(myDSindex, P3.DesignSections.GetUpperBound(0)), 0)
                    Dim DS As DesignSection = P3.DesignSections(myDSindex)

                    Dim FS As Double = WL.GetFS_Structural(RESstiff.Stage, DS)
                    Dim MySteelDesignCodeIndex As Integer = 4
                    If MOD_SteelCodes.SteelCodes(DS.MySteelCode).IsService = True Then
                        FS = 1
                        MySteelDesignCodeIndex = 3
                    End If
                    ' The governing stage is recalculated with stiffener design mode 2 into a
                    ' scratch result that is not added to CI.RES; only its stiffener height,
                    ' thickness and weld size are used.
                    PerformCalculationsForStage(iMyStageMaxLoadStiffeners, CI, WL, S3, UseWaleN1, RESstiff, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, FS, 2, MySteelDesignCodeIndex, P3)
                    ' If mode 2 gives no OK summary, no stiffeners are set and no message is added
                    ' here; the final recheck then decides which stiffener status is reported.
                    If RESstiff.RES.StiffSummary.OK = True Then
                        Dim tStiffener As Double = RESstiff.RES.StiffStageSummary.Tstiff
                        Dim tH As Double = RESstiff.RES.StiffStageSummary.Hstiff
                        Dim tW As Double = RESstiff.RES.StiffStageSummary.Twelds
                        outList.Add("Stiffeners added: H= " & Math.Round(tH, P3.GeneralInfo.RoundDX) & P3.GeneralInfo.UnitD & ", t= " & Math.Round(tStiffener, P3.GeneralInfo.RoundDX) & P3.GeneralInfo.UnitD & ", welds (2x)= " & Math.Round(tW, P3.GeneralInfo.RoundDX + 2) & P3.GeneralInfo.UnitD)
                        SteelConnectionGenerator.SetStiffeners(CI, WL, S3, P3.WallPerimeters, P3.NODES, P3.NODES_VAR, UseWaleN1, P3.WaleSegments, P3.GeneralInfo, tStiffener, tW, tH, P3)
                    End If
                Else
                    outList.Add("Stiffeners removed because they are not required")
                    CI.Stiffeners.Clear()
                End If
            End If


            ' The stub step uses ConnectorWeldStressCheckMax from the results computed before this
            ' function changed anything, so the new weld size and stiffeners are not yet reflected
            ' in it.
            If CI.HasStubConnection(P3) = True Then
                Dim StubWeldMinSize As Double = OptimizeStubConnectorWeld(CI, P3.GeneralInfo)
                ' A size of -1 means no stub check above 0 was recorded, or no 1/16 in step up to
                ' 0.75 in exceeded the requirement; the connector welds then keep their current
                ' size.
                If StubWeldMinSize > 0 Then
                    CI.ConnectorWeld = StubWeldMinSize
                    'update
                    For Each CW As Weld In CI.ConnectorWelds
                        CW.t = StubWeldMinSize
                    Next
                Else
                    outList.Add("Connector stub to strut welds not be optimized, maximum practical weld size 0.75 inches")
                End If
            End If
            ' Full recheck with the new weld, stiffeners and stub weld, so that the maxima on CI
            ' and the status messages below describe the final configuration.
            PerformCalculationsForAllStages(CI, P3)
            If CI.StiffenersRequired = True Then
                If CI.StiffenersOK = False Then
                    ' Messages are inserted at the front, so the weld warning inserted last
                    ' appears first, then the stiffener status, then the step messages in the
                    ' order they were added.
                    outList.Insert(0, "Stiffeners are required but optimization routine failed to find appropriate size.")
                Else
                    outList.Insert(0, "Stiffeners are required, optimization routine obtained size.")
                End If
            End If
            If CI.WeldStressRatioMax > 1 Then
                outList.Insert(0, "Optimization could not determine reasonable weld size. Consider adding other resisting elements.")
            End If

            SteelConnectionGenerator.SetWeldDrawingPathsPlan(CI, P3)

            Return outList
        End Function
        ''' <summary>
        ''' Rounds a weld size up to the next multiple of 1/16 in, with the step scaled to the
        ''' project's units when UnitSystem is above 1. In inches, 0.2 gives Int(3.2) = 3 steps =
        ''' 0.1875, which is below 0.2, so 0.25 is returned; 0.25 is already a multiple and comes
        ''' back unchanged; 0 gives 0. The ByRef argument t is not modified.
        ''' </summary>
        Public Shared Function ReturnRoundedWeldSize(ByRef t As Double, ByRef MyI As ProjectInformation) As Double
            Dim InterIncrement As Double = 0.0625
            Dim MyUC As UnitConversion
            If MyI.UnitSystem > 1 Then
                MyUC = MOD_UnitConversions.DetermineUnitConvertor(1, MyI.UnitSystem)
                InterIncrement *= MyUC.Dx
            End If
            Dim InterNew As Double = (Int(t / InterIncrement)) * InterIncrement
            If InterNew < t Then
                InterNew += InterIncrement
            End If
            Return InterNew
        End Function

        ''' <summary>
        ''' Wale-to-wale counterpart of OptimizeConnectionStrutToWaler. It follows the same weld,
        ''' stiffener and recheck steps and builds messages the same way, but has no stub-connector
        ''' step and uses the waler generators for weld paths and stiffeners.
        ''' </summary>
        Public Shared Function OptimizeConnectionWalerToWaler(ByRef CI As MOD_SteelConnectionInstance.SteelConnectionInstance, ByRef P3 As Project3D_Deep) As List(Of String)

            ' Expects CI.RES to be filled already by PerformCalculationsForAllStagesWaler for
            ' every stage active on both wales; this function does not compute results, and
            ' stages without one are skipped.
            Dim WL As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, CI.WALER_TAG)
            Dim S3 As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, CI.STRUT_TAG)
            If WL Is Nothing = True Then Return Nothing
            If S3 Is Nothing = True Then Return Nothing
            Dim nStageWL As Integer = WL.MyWaler.RES.GetUpperBound(0)
            Dim nStageST As Integer = S3.IsActive.GetUpperBound(0)
            Dim nStageMax As Integer = Math.Min(nStageWL, nStageST)
            Dim UseWaleN1 As Boolean = True
            Dim outList As New List(Of String)
            If WL.WalesMatchW2PlanNodesOnEnd(S3) = True Then
                'wale elements match at this connection
                UseWaleN1 = False

            End If
            ' Same governing-stage rule as the strut version: a ratio must exceed 0 to count, and
            ' MaxWeldSize is taken only from stages that raise the running maximum.
            Dim iMyStageMaxLoad As Integer = -1
            Dim MaxLoadRatioAtConnection As Double = 0
            Dim MaxWeldSize As Double
            For iStage = 0 To nStageMax
                If WL.IsActive(iStage) = True And S3.IsActive(iStage) = True Then
                    Dim RES As SteelConnectionDeepResults = SteelConnectionDeepResults.ReturnBasedOnStageNumber(CI.RES, iStage)
                    If RES IsNot Nothing AndAlso RES.RES.WeldsStressRatio > MaxLoadRatioAtConnection Then
                        iMyStageMaxLoad = iStage
                        MaxLoadRatioAtConnection = RES.RES.WeldsStressRatio
                        MaxWeldSize = Math.Max(MaxWeldSize, RES.RES.TweldsMin)
                    End If
                End If
            Next

            If iMyStageMaxLoad >= 0 Then
                Dim MinWStrutsWeldSets As Double = Math.Round(((MinStrutWeldSizeInches * P3.GeneralInfo.ConvLD) / 12), P3.GeneralInfo.RoundDX + 1)
                MaxWeldSize = ReturnRoundedWeldSize(MaxWeldSize, P3.GeneralInfo)
                CI.BaseWeld = Math.Max(MaxWeldSize, MinWStrutsWeldSets)
                For Each w As Weld In CI.StrutWelds
                    w.t = CI.BaseWeld
                Next

                ' Waler weld paths are rebuilt from the wale sections, without a tie node or the
                ' UseWaleN1 choice.
                SteelConnectionGenerator.SetWeldDrawingPathsPlanFullWaler(CI, S3, WL, P3.GeneralInfo, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSections, P3)
                outList.Add("Weld size:" & CI.BaseWeld & " " & P3.GeneralInfo.UnitD)
            End If

            'OPTION, if base plates are not practical to be the maximum values for each stage,
            'then determine values for each one, if possible-optimize all values for stage
            If CI.StiffenersRequired = True Then
                Dim iMyStageMaxLoadStiffeners As Integer = -1
                Dim MaxLoadRatioStiffAtConnection As Double = 0
                For iStage = 0 To nStageMax
                    If WL.IsActive(iStage) = True And S3.IsActive(iStage) = True Then
                        Dim RES As SteelConnectionDeepResults = SteelConnectionDeepResults.ReturnBasedOnStageNumber(CI.RES, iStage)
                        If RES IsNot Nothing AndAlso RES.RES.StiffStageSummary.StressCheckPlates > MaxLoadRatioStiffAtConnection Then
                            iMyStageMaxLoadStiffeners = iStage
                            MaxLoadRatioStiffAtConnection = RES.RES.StiffStageSummary.StressCheckPlates
                        End If
                    End If
                Next
                If iMyStageMaxLoadStiffeners >= 0 And MaxLoadRatioStiffAtConnection > 0 Then
                    Dim RESstiff As New SteelConnectionDeepResults
                    RESstiff.Stage = iMyStageMaxLoadStiffeners
                    Dim myDSindex As Integer = P3.WallPerimeters(0).DS_Index
                    myDSindex = Math.Max(Math.Min(myDSindex, P3.DesignSections.GetUpperBound(0)), 0)
                    Dim DS As DesignSection = P3.DesignSections(myDSindex)

                    Dim FS As Double = WL.GetFS_Structural(RESstiff.Stage, DS)
                    Dim MySteelDesignCodeIndex As Integer = 4
                    If MOD_SteelCodes.SteelCodes(DS.MySteelCode).IsService = True Then
                        FS = 1
                        MySteelDesignCodeIndex = 3
                    End If
                    ' Scratch recheck of the governing stage in design mode 2.
                    ' SetStiffenersWalerToWaler receives the thickness and weld size but not the
                    ' stiffener height shown in the message.
                    PerformCalculationsForStageWaler(iMyStageMaxLoadStiffeners, CI, WL, S3, UseWaleN1, RESstiff, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, FS, 2, MySteelDesignCodeIndex, P3)
                    If RESstiff.RES.StiffSummary.OK = True Then
                        Dim tStiffener As Double = RESstiff.RES.StiffStageSummary.Tstiff
                        Dim tH As Double = RESstiff.RES.StiffStageSummary.Hstiff
                        Dim tW As Double = RESstiff.RES.StiffStageSummary.Twelds
                        outList.Add("Stiffeners added: H= " & Math.Round(tH, P3.GeneralInfo.RoundDX) & P3.GeneralInfo.UnitD & ", t= " & Math.Round(tStiffener, P3.GeneralInfo.RoundDX) & P3.GeneralInfo.UnitD & ", welds (2x)= " & Math.Round(tW, P3.GeneralInfo.RoundDX + 2) & P3.GeneralInfo.UnitD)

                        SteelConnectionGenerator.SetStiffenersWalerToWaler(WL, S3, CI, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSections, P3.GeneralInfo, tStiffener, tW, P3)
                    End If
                Else
                    outList.Add("Stiffeners removed because they are not required")
                    CI.Stiffeners.Clear()
                End If
            End If

            ' Rerun with the new weld and stiffeners so that the status checks below use the final
            ' maxima.
            PerformCalculationsForAllStages(CI, P3)
            If CI.StiffenersRequired = True Then
                If CI.StiffenersOK = False Then
                    outList.Insert(0, "Stiffeners are required but optimization routine failed to find appropriate size.")
                Else
                    outList.Insert(0, "Stiffeners are required, optimization routine obtained size.")
                End If
            End If
            If CI.WeldStressRatioMax > 1 Then
                outList.Insert(0, "Optimization could not determine reasonable weld size. Consider adding other resisting elements.")
            End If
            Return outList
        End Function
        ''' <summary>
        ''' Calculate and set the steel connection results based on stage number
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="CI"></param>
        ''' <param name="W"></param>
        ''' <param name="S3"></param>
        ''' <param name="RES"></param>
        ''' <param name="NN"></param>
        ''' <param name="NV"></param>
        ''' <param name="WP"></param>
        Public Shared Sub PerformCalculationsForStage(ByRef MyN As Integer, ByRef CI As MOD_SteelConnectionInstance.SteelConnectionInstance, ByRef W As WaleSegment, ByRef S3 As Strut3DD, ByRef IsAtStart As Boolean, ByRef RES As SteelConnectionDeepResults, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter), ByRef FS As Double, ByRef MyStiffenerDesignMode As Integer, ByRef CodeIndex As Integer, ByRef P3 As Project3D_Deep)

            ' Distance along wale W from its start node to the strut end chosen by IsAtStart; it
            ' selects the wale element whose forces load the connection.
            Dim XaxialOffsetFromWale As Double = S3.DistanceFromStartWaleNode(W, IsAtStart, NN, NV, WP)
            Dim MyLW As Double = W.ReturnLength(NN, NV, WP)
            Dim iWaleAtConnection As Integer = W.Find_iAtX(XaxialOffsetFromWale)
            ' A position outside the wale's elements gives a negative index, and the stage keeps
            ' its initial results; the caller still adds that RES to CI.RES.
            If iWaleAtConnection < 0 Then
                Exit Sub
            End If
            Dim SC As New SteelConnection
            SC.PaBeam = W.MyWaler.RES(MyN).PI(iWaleAtConnection)
            SC.Vy = Math.Max(Math.Abs(W.MyWaler.RES(MyN).VI(iWaleAtConnection)), Math.Abs(W.MyWaler.RES(MyN).VJ(iWaleAtConnection)))
            Dim wL As New BeamLoad
            Dim AxialStrut As Double
            ' Strut axial force at the connected end for this stage; its sign is kept through the
            ' load split below.
            If IsAtStart = True Then
                AxialStrut = S3.MySupport.FxST(MyN)
            Else
                AxialStrut = S3.MySupport.FxEND(MyN)
            End If
            ' With connected splays, the vertical load at this end comes from the end reactions of
            ' the strut group, index 0 for the start and 1 for the end.
            If S3.SplaysAreConnected(MyN, P3.Struts3D) Then
                Dim VertReactions As New List(Of Double)
                VertReactions = S3.VerticalReactionAtEnds(MyN, P3.Struts3D, NN, P3.GeneralInfo, WP, P3.WaleSegments, P3)
                If IsAtStart = True Then
                    wL.Vy = VertReactions(0)
                Else
                    wL.Vy = VertReactions(1)
                End If
            Else
                ' Without splays, the end force is replaced by the member force Fx when Fx is
                ' larger in the same direction: FxST = -50 with Fx = -60 gives -60, while FxST =
                ' 40 with Fx = 30 keeps 40. The vertical load is then half the strut's weight.
                If AxialStrut > 0 Then
                    AxialStrut = Math.Max(AxialStrut, S3.MySupport.Fx(MyN))
                Else
                    AxialStrut = Math.Min(AxialStrut, S3.MySupport.Fx(MyN))
                End If

                wL.Vy = S3.Return_Weight(P3) / 2
            End If

            ' The strut force is split by the horizontal angle into a normal part P and a shear
            ' part Vx, both factored by FS; 100 at 30 degrees with FS 1.5 gives P = 0.866 x 150 =
            ' 129.9 and Vx = 0.5 x 150 = 75.
            wL.P = Math.Abs(Math.Cos(RAD(CI.AngHOR))) * AxialStrut * FS
            wL.Vx = Math.Abs(Math.Sin(RAD(CI.AngHOR))) * AxialStrut * FS

            SC.Welds.AddRange(Weld.CloneList(CI.StrutWelds))
            SC.StiffenerPlates.AddRange(SteelStiffener.CloneList(CI.Stiffeners))
            SC.tWelds = CI.BaseWeld
            SC.UseStrutAngleAA = True
            SC.StrutAngleAA = CI.AngHOR
            Dim MyStrut As Strut = P3.Struts(S3.SP_Index)
            SC.StrutAlignment = 1
            ' The strut position is measured from the nearer wale end: at 3 on a wale of length 10
            ' it is 3, and at 8 it is 2.
            SC.XstrutLocation = Math.Min(XaxialOffsetFromWale, MyLW - XaxialOffsetFromWale)
            SC.StiffenerDesignMode = MyStiffenerDesignMode   ' 1'CBI results, 2-force session, 3- load per plate


            Dim myLbrace As Double
            Dim MyZeroLengths() As Double = W.ReturnBracingLengthsAlongWaler(MyN, P3)
            Dim nBraceMax As Integer = MyZeroLengths.GetUpperBound(0)
            For iBrace = 0 To nBraceMax
                If Math.Round(XaxialOffsetFromWale, 4) = Math.Round(MyZeroLengths(iBrace), 4) Then

                    Select Case iBrace
                        Case 0
                            myLbrace = MyZeroLengths(1)
                        Case nBraceMax
                            myLbrace = MyZeroLengths(nBraceMax) - MyZeroLengths(nBraceMax - 1)
                        Case Else
                            myLbrace = Math.Max(MyZeroLengths(iBrace) - MyZeroLengths(iBrace - 1), MyZeroLengths(iBrace + 1) - MyZeroLengths(iBrace))
                    End Select
                End If
            Next

            'determine if beam is a channel
            Select Case MyStrut.BM.Type
                Case 0
                    If MyStrut.BM.IsFlat = False Then
                        SC.StrutAlignment = 2
                    End If
            End Select
            ' CInt rounds halves to even, so 3 stiffeners give 2 plates, 5 give 2 and 4 give 2.
            SC.Nplates = CInt(CI.Stiffeners.Count / 2)
            SC.StrutLocationOption = 3
            ' The wale section is the beam that receives the strut; for multiple-beam wales, the
            ' count and clear spacing are passed on as well.
            SC.Beam = P3.WaleSections(W.WL_Index).BM
            If P3.WaleSections(W.WL_Index).UseMultipleBeams = True Then
                SC.UseMultipleBeams = True
                SC.nBeams = P3.WaleSections(W.WL_Index).nBeams
                SC.ClearBetweenBeams = P3.WaleSections(W.WL_Index).Cclear
            End If
            SC.Strut = P3.Struts(S3.SP_Index).BM
            Dim HasStub As Boolean
            Dim StubWeldAxialRes As Boolean
            ' Stub handling applies only when the strut section type is not 0. ConnectionBeamType
            ' 1 keeps the strut section but marks a stub; 2 and 3 check the connector beam in
            ' place of the strut, and only 2 adds the weld withdrawal check.
            If P3.Struts(S3.SP_Index).BM.Type <> 0 Then
                Select Case CI.ConnectionBeamType
                    Case 0
                    Case 1
                        HasStub = True
                    Case 2
                        SC.Strut = CI.ConnectorBeam
                        HasStub = True
                        StubWeldAxialRes = True
                    Case 3
                        SC.Strut = CI.ConnectorBeam
                        HasStub = True
                End Select
            End If
            Dim myBP As BearingPlate
            ' The base plate is the one attached at the connected strut end; when there is none,
            ' HasBasePlateResults stays False and the description reads N/A.
            If IsAtStart = True Then
                myBP = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, S3.AttachedStartPlateTag)
            Else
                myBP = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, S3.AttachedEndPlateTag)
            End If
            RES.RES.HasBasePlateResults = False
            CI.BasePlateDescribe = "N/A"
            If myBP Is Nothing = False Then
                SC.BasePlateExists = True
                SC.BasePlate.T = myBP.t1
                SC.BasePlate.B = myBP.B
                SC.BasePlate.W = myBP.Btop
                SC.BasePlate.Fy = P3.Steel(myBP.SteelMatIndex).Ft(0)
                SC.BasePlate.Weld = CI.BasePlateWeld
                SC.BasePlate.WeldSize = CI.BasePlateWeld
                ' Ultimate strength is estimated as Fy x 58/36 (Fy 36 gives 58, Fy 50 gives about
                ' 80.6), then capped by the material's E times a fixed factor.
                SC.BasePlate.Fu = SC.BasePlate.Fy * 58 / 36
                SC.BasePlate.Fu = Math.Min(SC.BasePlate.Fu, P3.Steel(myBP.SteelMatIndex).E * 0.00224138)
                RES.RES.HasBasePlateResults = True
                CI.BasePlateDescribe = "PL" & Math.Round(myBP.B, P3.GeneralInfo.RoundDX) & "x" & Math.Round(myBP.Btop, P3.GeneralInfo.RoundDX) & "x" & Math.Round(myBP.t1, P3.GeneralInfo.RoundDX)

            End If

            Dim SCC As New SteelConnectionCalculator
            'such that the BaseMetalThickness remains at the input
            SCC.WeldDesignMode = 2
            SCC.DesignCode = CodeIndex
            ' Factored loads are recorded before the calculation, but wL.Vy is passed to the
            ' calculator unfactored while RES holds Vy x FS. The stub moment uses the factored
            ' value: Vy 10, FS 1.5 and a stub distance of 0.5 give 7.5.
            RES.RES.F_Normal = wL.P
            RES.RES.Vx = wL.Vx
            RES.RES.Vy = wL.Vy * FS
            RES.RES.P_axial = AxialStrut * FS
            RES.RES.FS_LOADS = FS
            RES.RES.Myy = 0
            Dim stubMoment As Double = 0
            If HasStub = True Then
                Dim iLexternal As Double = CI.ReturnDistanceForStub(P3.GeneralInfo, S3, P3)
                stubMoment = RES.RES.Vy * iLexternal
                wL.Myy = stubMoment
                RES.RES.Myy = stubMoment
            End If
            SCC.CalculateConnection(SC, RES.RES, wL, P3.GeneralInfo)
            If HasStub = True Then
                If StubWeldAxialRes = True Then
                    ' The stub checks use the factored axial force stored just above.
                    CalculateStubWeldAxialResistance(CI, RES.RES, P3.GeneralInfo, CodeIndex, RES.RES.P_axial)
                End If
                StubAxialMemberStrength(CI, S3, P3.GeneralInfo, RES.RES, RES.RES.P_axial, CodeIndex, P3)
            End If
            ' After the calculation the load fields are written again: P, Vx and the axial force
            ' stay factored, but Vy is stored without FS.
            RES.RES.F_Normal = wL.P
            RES.RES.Vx = wL.Vx
            RES.RES.Vy = wL.Vy
            wL.Myy = stubMoment / FS
            RES.RES.P_axial = AxialStrut * FS
        End Sub
        ''' <summary>
        ''' Wale-to-wale stage check: W is the main wale, taken at its start (x = 0), and S3 is the
        ''' abutting wale whose axial force plays the strut force.
        ''' </summary>
        Public Shared Sub PerformCalculationsForStageWaler(ByRef MyN As Integer, ByRef CI As MOD_SteelConnectionInstance.SteelConnectionInstance, ByRef W As WaleSegment, ByRef S3 As WaleSegment, ByRef IsAtStart As Boolean, ByRef RES As SteelConnectionDeepResults, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter), ByRef FS As Double, ByRef MyStiffenerDesignMode As Integer, ByRef CodeIndex As Integer, ByRef P3 As Project3D_Deep)
            Dim XaxialOffsetFromWaleW1 As Double = 0
            Dim MyLW As Double = W.ReturnLength(NN, NV, WP)
            Dim iWaleAtConnection As Integer = W.Find_iAtX(XaxialOffsetFromWaleW1)
            If iWaleAtConnection < 0 Then
                Exit Sub
            End If

            Dim SC As New SteelConnection
            SC.PaBeam = W.MyWaler.RES(MyN).PI(iWaleAtConnection)
            SC.Vy = Math.Max(Math.Abs(W.MyWaler.RES(MyN).VI(iWaleAtConnection)), Math.Abs(W.MyWaler.RES(MyN).VJ(iWaleAtConnection)))
            Dim wL As New BeamLoad
            Dim AxialStrut As Double
            ' The clearance is W's plan width stretched by the angle; a width of 1.0 at 60 degrees
            ' gives 1.0 / 0.5 = 2.0 along S3.
            Dim myClearance As Double = W.Return_MyPlanWidth(P3.WaleSections, P3.HydraulicWalers, W.WL_Index, P3)
            myClearance *= (1 / Math.Abs(Math.Cos(RAD(CI.AngHOR))))
            Dim MyWaleIa As Integer = 0
            Dim MyWaleIB As Integer = 0
            Dim L2 As Double = S3.ReturnLength(NN, NV, WP)
            Dim VW2 As Double
            Dim VW1 As Double
            If IsAtStart = True Then
                ' The axial force is the larger signed value of PI and PJ at S3's first element
                ' (start) or last element (end); PI -20 with PJ -15 gives -15, since Math.Max
                ' compares signed values.
                AxialStrut = S3.MyWaler.RES(MyN).PI(0)
                AxialStrut = Math.Max(AxialStrut, S3.MyWaler.RES(MyN).PJ(0))
                ' S3's shear is read at the element one clearance in from the connected end and at
                ' its neighbour toward that end, clamped to valid indices; at the end, a position
                ' not found falls back to the last element.
                MyWaleIa = S3.Find_iAtX(myClearance)
                MyWaleIB = Math.Max(0, MyWaleIa - 1)

            Else
                Dim ib As Integer = S3.MyWaler.RES(MyN).PI.GetUpperBound(0)
                AxialStrut = S3.MyWaler.RES(MyN).PI(ib)
                AxialStrut = Math.Max(AxialStrut, S3.MyWaler.RES(MyN).PJ(ib))
                MyWaleIa = S3.Find_iAtX(L2 - myClearance)
                If MyWaleIa < 0 Then
                    MyWaleIa = ib
                End If
                MyWaleIB = Math.Min(MyWaleIa + 1, ib)
            End If
            MyWaleIa = Math.Max(MyWaleIa, 0)
            VW2 = Math.Max(Math.Abs(S3.MyWaler.RES(MyN).VI(MyWaleIa)), Math.Abs(S3.MyWaler.RES(MyN).VJ(MyWaleIa)))
            VW1 = Math.Max(Math.Abs(S3.MyWaler.RES(MyN).VI(MyWaleIB)), Math.Abs(S3.MyWaler.RES(MyN).VJ(MyWaleIB)))
            ' The larger of the two shears is used, and it is turned into an added Vx by dividing
            ' by |cos| and factoring: shear 10 at 60 degrees with FS 1.5 adds 30.
            VW2 = Math.Max(VW2, VW1)
            ' No vertical load is applied between two wales.
            wL.Vy = 0
            wL.P = Math.Abs(Math.Cos(RAD(CI.AngHOR))) * AxialStrut * FS
            wL.Vx = Math.Abs(Math.Sin(RAD(CI.AngHOR))) * AxialStrut * FS
            wL.Vx += VW2 / Math.Abs(Math.Cos(RAD(CI.AngHOR))) * FS
            SC.Welds.AddRange(Weld.CloneList(CI.StrutWelds))
            SC.StiffenerPlates.AddRange(SteelStiffener.CloneList(CI.Stiffeners))
            SC.tWelds = CI.BaseWeld
            SC.UseStrutAngleAA = True
            SC.StrutAngleAA = CI.AngHOR
            Dim MyStrut As WaleSection = P3.WaleSections(S3.WL_Index)
            SC.StrutAlignment = 1
            SC.StrutLocationOption = 1
            SC.StiffenerDesignMode = MyStiffenerDesignMode

            Dim myLbrace As Double
            Dim MyZeroLengths() As Double = W.ReturnBracingLengthsAlongWaler(MyN, P3)
            Dim nBraceMax As Integer = MyZeroLengths.GetUpperBound(0)
            For iBrace = 0 To nBraceMax
                If Math.Round(XaxialOffsetFromWaleW1, 4) = Math.Round(MyZeroLengths(iBrace), 4) Then

                    Select Case iBrace
                        Case 0
                            myLbrace = MyZeroLengths(1)
                        Case nBraceMax
                            myLbrace = MyZeroLengths(nBraceMax) - MyZeroLengths(nBraceMax - 1)
                        Case Else
                            myLbrace = Math.Max(MyZeroLengths(iBrace) - MyZeroLengths(iBrace - 1), MyZeroLengths(iBrace + 1) - MyZeroLengths(iBrace))
                    End Select
                End If
            Next

            'determine if beam is a channel
            Select Case MyStrut.BM.Type
                Case 0
                    If MyStrut.BM.IsFlat = False Then
                        SC.StrutAlignment = 2
                    End If
            End Select
            SC.Nplates = CInt(CI.Stiffeners.Count / 2)
            SC.StrutLocationOption = 3
            SC.Beam = P3.WaleSections(W.WL_Index).BM
            If P3.WaleSections(W.WL_Index).UseMultipleBeams = True Then
                SC.UseMultipleBeams = True
                SC.nBeams = P3.WaleSections(W.WL_Index).nBeams
                SC.ClearBetweenBeams = P3.WaleSections(W.WL_Index).Cclear
            End If
            ' S3's section plays the strut role in the connection.
            SC.Strut = P3.WaleSections(S3.WL_Index).BM
            Dim SCC As New SteelConnectionCalculator
            'such that the BaseMetalThickness remains at the input
            SCC.WeldDesignMode = 2
            SCC.DesignCode = CodeIndex
            RES.RES.F_Normal = wL.P
            RES.RES.Vx = wL.Vx
            RES.RES.Vy = wL.Vy * FS
            RES.RES.P_axial = AxialStrut * FS
            RES.RES.FS_LOADS = FS
            RES.RES.Myy = 0
            SCC.CalculateConnection(SC, RES.RES, wL, P3.GeneralInfo)
            RES.RES.F_Normal = wL.P
            RES.RES.Vx = wL.Vx
            RES.RES.Vy = wL.Vy
            RES.RES.P_axial = AxialStrut * FS
        End Sub
        ''' <summary>
        ''' Calculates the welded connection failure strength due to withdrawal at the stub to strut connection
        ''' </summary>
        ''' <param name="CI"></param>
        ''' <param name="RES"></param>
        ''' <param name="MyI"></param>
        ''' <param name="CodeIndex"></param>
        ''' <remarks></remarks>
        Public Shared Sub CalculateStubWeldAxialResistance(ByRef CI As MOD_SteelConnectionInstance.SteelConnectionInstance, ByRef RES As MOD_SteelConnectionData.SteelConnectionResults, ByRef MyI As ProjectInformation, ByRef CodeIndex As Integer, ByRef Paxial As Double)
            'this is actually an axial withdrawal check
            Dim totalL As Double = CI.Stub_L * 4 'conservative
            ' The check ratio is absolute, so the sign of Paxial does not matter: 30 against a
            ' strength of 60 gives 0.5.
            Dim NormalStrength As Double = SteelConnectionCalculator.WeldStrengthDesignAxialOrShear(totalL, CI.ConnectorWeld, CI.WeldDesignation, MyI, CodeIndex)
            RES.Stub_WeldResistanceProvided = NormalStrength
            RES.Stub_WeldResistanceStressCheck = Math.Abs(Paxial / NormalStrength)

            'Second, calculate the strength of the base metal for direct shear (plate shear only)
            Dim ShearThickness = CI.ConnectorBeam.tw
            ' Base-metal shear uses half the total weld length and the connector's web thickness.
            RES.Stub_AxialShearStrength = SteelConnectionCalculator.PlateShearStrength(totalL * 0.5, ShearThickness, CI.ConnectorBeam.Fy, MyI, CodeIndex)
            RES.Stub_AxialShearStrengthCheck = Math.Abs(Paxial / RES.Stub_AxialShearStrength)
        End Sub

        ''' <summary>
        ''' The current connector weld scaled by the worst stub weld check gives the required size
        ''' in unit system 1, the scale of the inch limits. The first 1/16 in step from
        ''' MinStrutWeldSizeInches to 0.75 strictly above that size is returned in project units.
        ''' With 0.25 in and a check of 1.5 the need is 0.375; 0.1875 to 0.375 do not exceed it, so
        ''' 0.4375 is returned. A check of 0.5 needs 0.125 and gives the minimum 0.1875. The
        ''' function returns -1 when the check is not above 0 or no step qualifies.
        ''' </summary>
        Public Shared Function OptimizeStubConnectorWeld(ByRef CI As MOD_SteelConnectionInstance.SteelConnectionInstance, ByRef MyI As ProjectInformation) As Double
            Dim MinWeldSizeInches As Double = SteelConnectionDeepCalculator.MinStrutWeldSizeInches
            Dim MaxWeldSizeInches As Double = 0.75
            Dim interInc As Double = 0.0625
            Dim WeldSizeCurrent As Double = CI.ConnectorWeld
            Select Case CI.ConnectorWeldStressCheckMax
                Case Is > 0
                    Dim retWeld As Double
                    Dim MyUC As UnitConversion
                    If MyI.UnitSystem > 1 Then
                        MyUC = MOD_UnitConversions.DetermineUnitConvertor(MyI.UnitSystem, 1)
                        WeldSizeCurrent *= MyUC.Dx
                    End If
                    retWeld = WeldSizeCurrent * CI.ConnectorWeldStressCheckMax
                    ' The step values are exact binary fractions, so 0.75 itself is reached as the
                    ' last candidate.
                    For i = MinWeldSizeInches To MaxWeldSizeInches Step interInc
                        If i > retWeld Then
                            retWeld = i
                            If MyI.UnitSystem > 1 Then
                                MyUC = MOD_UnitConversions.DetermineUnitConvertor(1, MyI.UnitSystem)
                                retWeld *= MyUC.Dx
                            End If
                            Return retWeld
                        End If
                    Next
                    Return -1            'no solution found within limits
                Case Else
                    Return -1
            End Select
        End Function
        ''' <summary>
        ''' Stores the stub member strength and the signed ratio Paxial/strength, unlike the
        ''' absolute weld ratios. Type 0 records a strength of -1 and a check of 0, so it never
        ''' raises the connection maxima.
        ''' </summary>
        Public Shared Sub StubAxialMemberStrength(ByRef CI As MOD_SteelConnectionInstance.SteelConnectionInstance, ByRef S3 As Strut3DD, ByRef MyI As ProjectInformation, ByRef RES As MOD_SteelConnectionData.SteelConnectionResults, ByRef Paxial As Double, ByRef CodeIndex As Integer, ByRef P3 As Project3D_Deep)
            Dim IsASD As Boolean = SteelConnectionCalculator.IsASD(CodeIndex)
            Select Case CI.ConnectionBeamType
                Case 0  'none

                    RES.Stub_AxialMemberStrength = -1
                    RES.Stub_AxialMemberStressCheck = 0
                Case 1  'gusset plate
                    RES.Stub_AxialMemberStrength = GussetPlateCompressiveStrength(CI, S3, MyI, IsASD, P3)
                    RES.Stub_AxialMemberStressCheck = Paxial / RES.Stub_AxialMemberStrength

                Case 2, 3   'W shape or wale extension
                    RES.Stub_AxialMemberStrength = StubWbeamCompressiveStrength(CI, S3, MyI, IsASD, P3)
                    RES.Stub_AxialMemberStressCheck = Paxial / RES.Stub_AxialMemberStrength
            End Select
        End Sub
        ''' <summary>
        ''' Treats a gusset stub as a compression plate under AISC 360-16, choosing the ASD or LRFD
        ''' code entry. The width is the smaller of the connector depth and a 30 degree spread over
        ''' twice the stub length plus the strut depth (or flange width for a Tee that is not flat).
        ''' </summary>
        Public Shared Function GussetPlateCompressiveStrength(ByRef CI As MOD_SteelConnectionInstance.SteelConnectionInstance, ByRef S3 As Strut3DD, ByRef MyI As ProjectInformation, ByRef IsASD As Boolean, ByRef P3 As Project3D_Deep) As Double
            Dim MySteelCode As Steel_Code
            If IsASD = True Then
                MySteelCode = SteelCodes(SteelCodesListSelectableASD.AISC_2005_ASD)
            Else
                MySteelCode = SteelCodes(SteelCodesListSelectable.AISC_360_16)
            End If
            Dim LG As Double
            Dim Dmax As Double = CI.ConnectorBeam.D
            Dim ub As Double = 1.2
            Dim MyStrut As Strut = P3.Struts(S3.SP_Index)
            Dim stD As Double = MyStrut.BM.D
            Select Case MyStrut.BM.Type
                Case BeamType.AISC
                    Exit Select
                Case BeamType.Tee
                    If MyStrut.BM.IsFlat = False Then
                        stD = MyStrut.BM.bf
                    End If
            End Select

            ' Stub_L = 10 and stD = 8 give 20 x 0.577 + 8 = 19.5; with a connector depth of 16, LG
            ' becomes 16.
            Dim Lplate As Double = CI.Stub_L * 2

            Dim L1 As Double = Lplate * Math.Tan(RAD(30)) + stD
            LG = Math.Min(Dmax, L1)
            Dim AngleRAD As Double = RAD(CI.AngHOR)
            Dim myL As Double = CI.ReturnDistanceForStub(MyI, S3, P3)
            Dim BC As Beam_Check
            ' The unbraced lengths on both axes equal the stub distance, with K = 1.2.
            BC.Lb = myL
            BC.Ly = myL
            BC.Lx = myL
            BC.Kx = ub
            BC.Ky = ub
            Dim C As New SteelBeamCalculator
            Dim MyWarn As New List(Of String)
            Dim myP = MyStrut.BM
            ' The strut section's tw and Fy are set to the connector beam's before
            ' SetPlateBeamProperties receives myP, width LG and that thickness.
            MyStrut.BM.tw = CI.ConnectorBeam.tw       'same thickness d
            MyStrut.BM.Fy = CI.ConnectorBeam.Fy      'same Fy
            ' E comes from the first steel material in the project.
            myP.E = P3.Steel(0).E
            CI.SetPlateBeamProperties(myP, LG, MyStrut.BM.tw)
            Dim Pu As Double = C.GussetPlatePu_AISC_360_16(myP, BC, MySteelCode, MyI, IsASD, MyWarn)
            Return Pu
        End Function
        ''' <summary>
        ''' Checks a W-shape or wale-extension stub as a column under AISC 360-16, using the
        ''' connector beam section with the same K of 1.2 and the stub distance as its unbraced
        ''' length.
        ''' </summary>
        Public Shared Function StubWbeamCompressiveStrength(ByRef CI As MOD_SteelConnectionInstance.SteelConnectionInstance, ByRef S3 As Strut3DD, ByRef MyI As ProjectInformation, ByRef IsASD As Boolean, ByRef P3 As Project3D_Deep) As Double
            Dim MySteelCode As Steel_Code
            If IsASD = True Then
                MySteelCode = SteelCodes(SteelCodesListSelectableASD.AISC_2005_ASD)
            Else
                MySteelCode = SteelCodes(SteelCodesListSelectable.AISC_360_16)
            End If
            Dim Dmax As Double = CI.ConnectorBeam.D
            Dim ub As Double = 1.2
            Dim MyStrut As Strut = P3.Struts(S3.SP_Index)
            Dim stD As Double = MyStrut.BM.D
            Select Case MyStrut.BM.Type
                Case BeamType.AISC
                    Exit Select
                Case BeamType.Tee
                    If MyStrut.BM.IsFlat = False Then
                        stD = MyStrut.BM.bf
                    End If
            End Select


            Dim AngleRAD As Double = RAD(CI.AngHOR)
            Dim myL As Double = CI.ReturnDistanceForStub(MyI, S3, P3)
            Dim BC As Beam_Check
            BC.Lb = myL
            BC.Ly = myL
            BC.Lx = myL
            BC.Kx = ub
            BC.Ky = ub
            Dim C As New SteelBeamCalculator
            Dim MyWarn As New List(Of String)
            Dim myP = CI.ConnectorBeam
            myP.E = P3.Steel(0).E

            Dim Pu As Double = C.Pu_AISC_360_16(myP, BC, MySteelCode, MyI, IsASD, MyWarn)
            Return Pu
        End Function

    End Class
    ''' <summary>
    ''' Pairs a stage index with the connection calculator's results, so per-stage lists can be
    ''' searched by stage and saved.
    ''' </summary>
    Public Class SteelConnectionDeepResults
        Public Stage As Integer
        Public RES As SteelConnectionResults
        ''' <summary>
        ''' Returns the first entry with a matching stage, or Nothing for a null list or a stage
        ''' with no entry, such as one skipped as inactive.
        ''' </summary>
        Public Shared Function ReturnBasedOnStageNumber(ByRef L As List(Of SteelConnectionDeepResults), ByRef MyN As Integer) As SteelConnectionDeepResults
            If L Is Nothing = True Then Return Nothing
            For Each DR As SteelConnectionDeepResults In L
                If DR.Stage = MyN Then
                    Return DR
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Stage is written with CStr; ReadXML looks for child elements named Stage and RES.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "SteelConnectionDeepResults")
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("Stage", CStr(Stage))
            RES.WriteToXML(wn, "results", "RES")
            wn.WriteEndElement()

        End Sub
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)

            For Each wni As Xml.XmlNode In wn

                Select Case wni.LocalName

                    Case "Stage"
                        ' CInt reads the integer written by CStr back; text that is not numeric
                        ' throws and stops the read.
                        Stage = CInt(wni.InnerText)
                    Case "RES"
                        RES.readxml(wni.ChildNodes)


                End Select
            Next
        End Sub
        ''' <summary>
        ''' Creates RES up front, so RES.RES can be written directly by the stage calculations and
        ''' by ReadXML.
        ''' </summary>
        Sub New()
            RES = New SteelConnectionResults
        End Sub

    End Class
End Module
