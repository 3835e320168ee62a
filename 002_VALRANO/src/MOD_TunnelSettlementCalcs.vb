''' <summary>
''' Computes tunnel-induced ground settlement on 2D design sections and on scattered 3D settlement
''' points. On a section, CalculateTunnelSettlementsAllStages builds surface points for each flagged
''' stage, adds every active tunnel's volume-loss trough and optional clay consolidation, then runs
''' one drawdown pass, and stores a TunnelSettlementResults2D per stage.
''' SuperImposeOnDesignSectionSettlements later merges those results into the stage settlement
''' lines. In 3D, consecutive alignment points span a plan quadrilateral whose end lines carry
''' profiles, from the same formulas or from crossing sections' stored 2D results, blended onto the
''' points inside. Vertical results accumulate in DV, horizontal ones in DX and DY, and lowered
''' water levels in ELW.
''' </summary>
Module MOD_TunnelSettlementCalcs
#Region "CLASS: TunnelSettlementOptions"
    ''' <summary>
    ''' Per-stage switches and spacing for the tunnel settlement analysis. The calculator reads
    ''' PerformAnalysis and IncludeConsolidation from the stages held in Staging(0) of a design
    ''' section.
    ''' </summary>
    Public Class TunnelSettlementOptions
        ''' <summary>
        ''' When True, CalculateTunnelSettlementsAllStages computes and stores results for that
        ''' stage. Otherwise the stage gets no TunnelSettlementResults2D entry.
        ''' </summary>
        Public PerformAnalysis As Boolean
        ''' <summary>
        ''' Point spacing. It starts at 5.0, and SetDefault drops it to 1.5 for unit codes above 1,
        ''' the same pair of values the calculator hard-codes for its surface spacing.
        ''' </summary>
        Public DX As Double = 5.0#
        ''' <summary>
        ''' When True for the stage being computed, each active tunnel also adds a clay
        ''' consolidation trough after its volume-loss trough.
        ''' </summary>
        Public IncludeConsolidation As Boolean
        ''' <summary>
        ''' Copies field by field; all three fields are value types, so the copy shares no state
        ''' with the original.
        ''' </summary>
        Public Function Clone() As TunnelSettlementOptions
            Dim R As New TunnelSettlementOptions
            R.PerformAnalysis = Me.PerformAnalysis
            R.DX = Me.DX
            R.IncludeConsolidation = Me.IncludeConsolidation

            Return R
        End Function
        ''' <summary>
        ''' Resets only DX, so the two flags keep their values. A MyU above 1 selects the smaller
        ''' spacing.
        ''' </summary>
        Public Sub SetDefault(ByRef MyU As Integer)
            DX = 5.0#
            If MyU > 1 Then
                DX = 1.5#
            End If
        End Sub
        ''' <summary>
        ''' Writes one TunnelSettlementOptions element tagged with the given ID, with one child
        ''' element per field and each value passed through CStr. ReadXML looks for the same child
        ''' names, so renaming an element here breaks reading it back.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("TunnelSettlementOptions")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("PerformAnalysis", CStr(PerformAnalysis))
            w.WriteElementString("DX", CStr(DX))
            w.WriteElementString("IncludeConsolidation", CStr(IncludeConsolidation))
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Takes the child nodes of a TunnelSettlementOptions element. Unknown names are ignored
        ''' and missing ones leave the current values. CBool and CDbl parse with the current
        ''' culture, as CStr wrote them, so writing and reading depend on the same culture settings;
        ''' an unparsable value throws.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each c As Xml.XmlNode In wn
                Select Case c.LocalName
                    Case "PerformAnalysis" : Me.PerformAnalysis = CBool(c.InnerText)
                    Case "DX" : Me.DX = CDbl(c.InnerText)
                    Case "IncludeConsolidation" : Me.IncludeConsolidation = CBool(c.InnerText)
                End Select
            Next c
        End Sub
        ''' <summary>
        ''' Converts DX in place, so calling it twice applies the factor twice; it must run once per
        ''' change of units.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            Me.DX *= U.rL
            If DoRound Then
                Me.DX = Math.Round(Me.DX, U.rL)
            End If
        End Sub
    End Class

#End Region


    ''' <summary>
    ''' Holds only shared helpers and no instance state. They cover the Gaussian volume-loss trough
    ''' formulas, the 2D section pipeline, 3D point generation and interpolation along alignments,
    ''' consolidation, and drawdown settlement.
    ''' </summary>
    Public Class TunnelSettlementCalculator

        ''' <summary>
        ''' Gaussian trough ordinate: Smax times exp(−(DX − Ri·sin THETAi)² / (2·iI²)), with the
        ''' width iI taken from depth and PHI_RAD. Callers pass THETAi as 0, so the Ri term vanishes
        ''' and the curve centres on DX = 0. At DX = iI the value is Smax·exp(−0.5) ≈ 0.607·Smax.
        ''' </summary>
        Public Shared Function Settlement_atX(ByRef Smax As Double, ByRef PHI_RAD As Double, ByRef depth As Double, ByRef DX As Double, ByRef Ri As Double, ByRef THETAi As Double) As Double
            ' iI is recomputed from depth here, so callers must pass the same depth they used for
            ' Smax to keep both on one trough width.
            Dim iI As Double = Settlement_iI(depth, PHI_RAD)
            Settlement_atX = Smax * Math.Exp(-(Math.Abs(DX - Ri * Math.Sin(THETAi)) ^ 2 / (2 * iI ^ 2)))
        End Function

        ''' <summary>
        ''' Trough width: depth / (sqrt(2π)·tan(π/4 − PHI_RAD/2)). Example: depth 10 and PHI_RAD
        ''' 0.5236 give tan(0.5236) = 0.5774, so iI = 10 / (2.5066·0.5774) ≈ 6.91. PHI_RAD must stay
        ''' below π/2; at π/2 the tangent is zero and the result becomes infinite.
        ''' </summary>
        Public Shared Function Settlement_iI(ByRef depth As Double, ByRef PHI_RAD As Double) As Double
            Settlement_iI = depth / (Math.Sqrt(2 * Math.PI) * Math.Tan(Math.PI / 4 - 0.5 * PHI_RAD))
        End Function

        ''' <summary>
        ''' Peak of a Gaussian trough whose area equals Vsettl: Vsettl / (sqrt(2π)·iI). Example:
        ''' Vsettl 1 and iI 6.91 give 1 / 17.32 ≈ 0.0577. A zero iI divides by zero.
        ''' </summary>
        Public Shared Function Smax_Tunnel(ByRef Vsettl As Double, ByRef iI As Double) As Double
            Smax_Tunnel = Vsettl / (Math.Sqrt(2 * Math.PI) * iI)
        End Function

        ''' <summary>
        ''' Adds one tunnel's volume-loss settlement to the 2D surface points PT. The outer cut
        ''' perimeter is split into short pieces, and each piece becomes a point source carrying its
        ''' share of the lost area. Every surface point above a source receives that source's
        ''' Gaussian trough vertically, through MoveNode, and its horizontal movement in DXPT, which
        ''' is aligned with PT by index. Sources use the soil at their own position, so a perimeter
        ''' crossing several layers mixes trough widths.
        ''' </summary>
        Public Shared Sub SetSettlementOnArrayPointsFromTunnelInstance2D(ByRef MyN As Integer, ByRef T As TunnelInstance, ByRef vLossPercent As Double, ByRef PT As List(Of NODE), ByRef MyI As ProjectInformation, ByRef nP As Integer, ByRef DS As DesignSection, ByRef MyB As Boring,
                                                                   ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep, ByRef DXPT As List(Of Double))
            Dim Asett As Double = 0.0#
            Dim Perimeter As Double = 10.0#
            Dim Vloss As Double
            Dim PTsurf As New List(Of NODE)
            '1) calculate total area
            Dim CUT As PerimeterLine = GetTunnelOuterPerimeter(T, MyN)
            ' With no active outer perimeter at stage MyN, the tunnel contributes nothing and PT
            ' is left untouched.
            If CUT Is Nothing Then Exit Sub
            ' The lost area Vloss is vLossPercent percent of this area; for example, area 28.27
            ' with 1.5 percent gives 0.424.
            Asett = CUT.CalculateArea
            '2) get total critical perimeter
            Perimeter = Region_Perimeter(CUT.pt, True)
            '3) subdivide the area in increments
            Vloss = Asett * vLossPercent / 100.0#
            ' Target piece length is the perimeter divided into nP pieces. nP is 24 from
            ' CalculateTunnelSettlementsAllStages, so a perimeter of 20 gives pieces of about
            ' 0.833.
            Dim DX As Double = Perimeter / nP
            ' Holds the lost area assigned to each source, at the same index as in PTsurf.
            Dim rPTsurf As New List(Of Double)
            ' Walks consecutive perimeter vertices, so the closing edge is included only if the
            ' last vertex repeats the first.
            For n As Integer = 0 To CUT.pt.Count - 2
                ' Zero-length edges are skipped, so they add neither points nor volume.
                If CUT.pt(n).X <> CUT.pt(n + 1).X Or CUT.pt(n).Y <> CUT.pt(n + 1).Y Then
                    '3.1) calculate the number of points to fit in the 
                    Dim Length As Double = Math.Sqrt((CUT.pt(n).X - CUT.pt(n + 1).X) ^ 2 + (CUT.pt(n).Y - CUT.pt(n + 1).Y) ^ 2)
                    ' CInt rounds to the nearest integer, with halves going to even. An edge of 5
                    ' with DX 0.833 gets 6 pieces; very short edges round to 0 and are lifted to 1
                    ' below.
                    Dim ex As Integer = CInt(Length / DX)
                    ex = Math.Max(ex, 1)
                    ' The actual piece length on this edge, so the pieces tile the edge exactly.
                    ' The shares nDX·Vloss/Perimeter then sum to Vloss when Perimeter equals the
                    ' summed edge lengths.
                    Dim nDX As Double = Length / ex
                    '3.2) calculate points and volume loss
                    For m As Integer = 1 To ex
                        Dim FromL As New NODE
                        ' Sources sit at piece midpoints, at fractions (m − 0.5)/ex along the
                        ' edge; with ex = 2 they fall at 1/4 and 3/4. The perimeter's Y becomes
                        ' the node's Z, matching surface points whose Z holds elevation.
                        FromL.X = CUT.pt(n).X + (m - 0.5) * (CUT.pt(n + 1).X - CUT.pt(n).X) / ex
                        FromL.Z = CUT.pt(n).Y + (m - 0.5) * (CUT.pt(n + 1).Y - CUT.pt(n).Y) / ex

                        PTsurf.Add(FromL)
                        rPTsurf.Add(nDX * Vloss / Perimeter)
                    Next m
                End If
            Next n

            ' phiSurf and cSurf run parallel to PTsurf by index.
            Dim phiSurf As New List(Of Double)
            Dim cSurf As New List(Of Double)
            For Each P As NODE In PTsurf
                Dim tempSoil As New Soil
                ' Looks up the soil at the source location; its FR, converted by RAD, becomes this
                ' source's PHI_RAD for the trough width.
                tempSoil = SoilAt_XYZ(MyN, P.X, P.Z, DS, MyB, MySoils, tempUserCode, True, DS.UseCustomLineMode, False, False, P3.Slabs, P3)
                phiSurf.Add(RAD(tempSoil.FR))
                ' Every cSurf entry is 0. It is later passed as THETAi to Settlement_atX, which
                ' removes the offset term there.
                cSurf.Add(0.0#)
            Next

            'calculate soil properties at each point
            '5) calculate settlements at each point in PT
            Dim PHI_RAD As Double
            Dim iI As Double
            Dim DZ As Double
            Dim Smax As Double
            Dim tempV As Double
            Dim Svert As Double
            Dim SD As Double

            ' Every source contributes to every surface point, so the cost is sources × points.
            ' Contributions from all sources and all tunnels add up.
            For n As Integer = 0 To PTsurf.Count - 1
                For i As Integer = 0 To PT.Count - 1
                    Try
                        ' Absolute horizontal offset for the vertical trough. It overwrites the
                        ' piece length DX, which is no longer needed.
                        DX = Math.Abs(PTsurf(n).X - PT(i).X)
                        ' Depth of the source below the point. Only sources below the point (DZ >
                        ' 0) contribute, so points level with or beneath a source get nothing from
                        ' it.
                        DZ = PT(i).Z - PTsurf(n).Z
                        If DZ > 0.0# Then
                            PHI_RAD = phiSurf(n)
                            ' Trough width from the source depth; for example, DZ 10 with PHI_RAD
                            ' 0.5236 gives iI ≈ 6.91.
                            iI = TunnelSettlementCalculator.Settlement_iI(DZ, PHI_RAD)
                            tempV = rPTsurf(n)
                            Smax = TunnelSettlementCalculator.Smax_Tunnel(tempV, iI)
                            ' MyI.ConvLD scales the peak before use; the horizontal part below
                            ' gets the same factor.
                            SD = Smax * MyI.ConvLD
                            ' R0 multiplies sin(Ci) inside Settlement_atX, so with Ci = 0 its
                            ' value has no effect.
                            Dim R0 As Double = 0.1
                            PHI_RAD = phiSurf(n)
                            Dim Ci = cSurf(n)
                            ' SD is passed as Smax, so the result is the scaled trough ordinate at
                            ' horizontal distance DX.
                            tempV = TunnelSettlementCalculator.Settlement_atX(SD, PHI_RAD, DZ, DX, R0, Ci)
                            Svert = tempV
                            tempV = rPTsurf(n)
                            ' Signed offset, source minus point. The horizontal result is
                            ' therefore positive for points with smaller X than the source and
                            ' negative for points with larger X.
                            DX = PTsurf(n).X - PT(i).X
                            ' Uses the same iI as the vertical part, so both components share one
                            ' trough width.
                            tempV = TunnelSettlementCalculator.DX_dueToVolumeLoss(tempV, DX, DZ, iI)
                            SD = tempV * MyI.ConvLD
                            ' DXPT collects the horizontal movement of each surface point across
                            ' all sources and tunnels.
                            DXPT(i) += SD
                            ' MoveNode receives the vertical amount as its third argument. The Y
                            ' of these nodes is what SuperImposeOnStageSettlements later reads as
                            ' settlement.
                            MoveNode(PT(i), 0.0#, Svert)
                        End If
                    Catch ex As Exception
                        i = i
                    End Try
                Next
            Next

        End Sub
        'Distances are meant to be absolute
        ' xNET = x_P - x_T
        ' zNET = z_P - z_T
        ' iI = depth/(sqrt(2*PI)*tan (PI/4-PHI/2))
        ' Vss = Vs*xNET/(sqrt(2*PI)*K*z^2)*exp (-xnet^2/2*K*z^2 )
        '     = Vs*xNET/(sqrt(2*PI)*iI*z^2)*exp (-xnet^2/2*iI^2 ) = Vs*xNET/(sqrt(2*PI)*z^2)*exp (-xnet^2/2*iI^2 )
        Public Shared Function DX_dueToVolumeLoss(ByRef Vs As Double, ByRef xNET As Double, ByRef zNet As Double, ByRef iI As Double) As Double
            ' K·zNet equals iI, so the expression reduces to Vs·xNET / (sqrt(2π)·iI·zNet) ·
            ' exp(−xNET² / (2·iI²)). Example: Vs 1, xNET = iI = 6.91 and zNet 10 give
            ' 6.91/(2.5066·6.91·10)·0.6065 ≈ 0.0242. The sign follows xNET. zNet must be nonzero;
            ' callers only reach this with depth above 0.
            Dim K As Double = iI / zNet
            DX_dueToVolumeLoss = Vs * xNET / (Math.Sqrt(2 * Math.PI) * K * zNet ^ 2) * Math.Exp(-xNET ^ 2 / (2 * (K * zNet) ^ 2))
        End Function
        ''' <summary>
        ''' Same expression with K supplied directly instead of being derived from iI and zNet.
        ''' </summary>
        Public Shared Function DX_dueToVolumeLossExactEq(ByRef Vs As Double, ByRef xNET As Double, ByRef zNet As Double, ByRef K As Double) As Double
            DX_dueToVolumeLossExactEq = Vs * xNET / (Math.Sqrt(2 * Math.PI) * K * zNet ^ 2) * Math.Exp(-xNET ^ 2 / (2 * (K * zNet) ^ 2))
        End Function

        ''' <summary>
        ''' Rebuilds DS.TunnelSettlementResults from scratch, with one entry per stage whose
        ''' Staging(0) options have PerformAnalysis set. Stages run from 0 through the value
        ''' GetNumberOfStages returns, inclusive.
        ''' </summary>
        Public Shared Sub CalculateTunnelSettlementsAllStages(ByRef DS As DesignSection,
                                                              ByRef MyB As Boring,
                                                              ByRef MySoils() As Soil,
                                                              ByRef P3 As Project3D_Deep)
            ' Number of pieces each tunnel perimeter is split into for the volume-loss sources.
            Dim nP As Integer = 24
            '1) reset current results. 
            DS.TunnelSettlementResults = New List(Of TunnelSettlementResults2D)
            '2) calculate points
            Dim nStg As Integer = DS.GetNumberOfStages

            For iStage As Integer = 0 To nStg
                If DS.Staging(0).S(iStage).TunnelOpts.PerformAnalysis Then
                    Dim SetPoints As New List(Of NODE)
                    Dim tempUserCode As General_SoilCode
                    Reset_SoilCode(tempUserCode)
                    ' A stage that uses one soil code, or several, fills tempUserCode through
                    ' Return_TempUserCode; otherwise it stays as Reset_SoilCode left it.
                    If DS.Staging(0).S(iStage).SoilCode_Use Or DS.Staging(0).S(iStage).UseMultipleCodes Then
                        DS.Return_TempUserCode(iStage, DS.Staging(0).S(iStage).SoilCode_Index, tempUserCode)
                    End If

                    Dim ELw As New List(Of Double)
                    Dim DXPT As New List(Of Double)
                    ' The call fills ELw and DXPT (DXPT is replaced through ByRef), and both are
                    ' copied beside the points, so index n of P, ELw and DXPT refers to one
                    ' surface point. ELw stays empty when no tunnel lowers the water.
                    SetPoints = CalculateTunnelSettlementsAtStage(iStage, nP, DS, MyB, MySoils, tempUserCode, P3, ELw, DXPT)

                    ' Nothing means the section has no tunnel instances. Such stages add no entry,
                    ' so GetObjectForStage returns Nothing for them.
                    If SetPoints IsNot Nothing Then
                        Dim TSR As New TunnelSettlementResults2D
                        TSR.StageNumber = iStage
                        TSR.P.AddRange(SetPoints)
                        TSR.ELw.AddRange(ELw)
                        TSR.DXPT.AddRange(DXPT)
                        DS.TunnelSettlementResults.Add(TSR)
                    End If
                End If
            Next iStage
        End Sub

        ''' <summary>
        ''' Picks the outer perimeter of the first model active at stage MyN. It tries every
        ''' DescriptionType 0 model first, then 1, then 2, so a model of an earlier type wins even
        ''' if it is listed later. Returns the result of Clone, or Nothing when no model qualifies.
        ''' </summary>
        Public Shared Function GetTunnelOuterPerimeter(ByRef T As TunnelInstance, ByRef MyN As Integer) As PerimeterLine
            '1) get desired model
            For Each M As TunnelModelRegion In T.Models
                If M.DescriptionType = 0 Then
                    If M.IsActive(MyN) Then
                        If M.outer IsNot Nothing Then
                            Return M.outer.Clone
                        End If
                    End If
                End If
            Next
            'unsupported
            For Each M As TunnelModelRegion In T.Models
                If M.DescriptionType = 1 Then
                    If M.IsActive(MyN) Then
                        If M.outer IsNot Nothing Then
                            Return M.outer.Clone
                        End If
                    End If
                End If
            Next
            'liner
            For Each M As TunnelModelRegion In T.Models
                If M.DescriptionType = 2 Then
                    If M.IsActive(MyN) Then
                        If M.outer IsNot Nothing Then
                            Return M.outer.Clone
                        End If
                    End If
                End If
            Next
            ' Callers treat Nothing as no contribution from this tunnel and exit.
            Return Nothing
        End Function
        ''' <summary>
        ''' Builds the surface points for stage MyN and returns them with settlement accumulated on
        ''' them. Every tunnel active at MyN adds its volume-loss trough, optionally followed by its
        ''' consolidation trough. One drawdown pass over all tunnels then follows, using DZ as the
        ''' radius. DXPT receives the horizontal movement per point and ELWdrawDown the lowered
        ''' water levels. Returns Nothing when the section has no tunnels.
        ''' </summary>
        Public Shared Function CalculateTunnelSettlementsAtStage(ByRef MyN As Integer,
                                                                 ByRef nP As Integer,
                                                                 ByRef DS As DesignSection,
                                                                 ByRef MyB As Boring,
                                                                 ByRef MySoils() As Soil,
                                                                 ByRef tempUserCode As General_SoilCode,
                                                                 ByRef P3 As Project3D_Deep,
                                                                 ByRef ELWdrawDown As List(Of Double),
                                                                 ByRef DXPT As List(Of Double)) As List(Of NODE)

            If DS.TunnelInstances Is Nothing Then Return Nothing
            If DS.TunnelInstances.Count = 0 Then Return Nothing
            '1) set array of points
            Dim PT As New List(Of NODE)
            ' Replaces the caller's list through ByRef, so the caller must read DXPT after the
            ' call rather than keep the old reference.
            DXPT = New List(Of Double)
            ' Point spacing and drawdown radius: 5 and 900, or 1.5 and 300 when UnitSystem is
            ' above 1. DZ is not a depth here; it is passed to SetDrawDownSettlement2DBase as Ro.
            Dim DX As Double = 5
            Dim DZ As Double = 900.0#

            If DS.ProjectInfo.UnitSystem > 1 Then
                DX = 1.5
                DZ = 300.0#
            End If
            ' Points along the left surface of wall 0 and the right surfaces of every wall,
            ' concatenated in that order.
            PT = GenerateDSpointsForTunnelSettlement(MyN, DS, DX)

            'allocate a dx every to each node
            If PT IsNot Nothing Then
                ' Adds one zero per point so DXPT(i) can be incremented by index.
                For n As Integer = 0 To PT.Count - 1
                    DXPT.Add(0.0#)
                Next
            End If

            Dim CurrentSettlement As Double
            '2) set Tunnel settlement
            For Each TI As TunnelInstance In DS.TunnelInstances
                If TI.IsActive(MyN) Then
                    '1) reset current settlement 
                    CurrentSettlement = 0.0#
                    '2) determine highest volume loss percent that is applicable for the current design section
                    For m As Integer = 0 To MyN
                        If TI.IsActive(m) Then
                            Dim TS As TunnelInstanceStageProperties
                            TS = TI.ReturnApplicableVolumeLossStageProp(m)
                            If TS IsNot Nothing Then
                                CurrentSettlement = Math.Max(CurrentSettlement, TS.SoilLossPercent)
                            End If
                        End If
                    Next
                    ' Multiplies by 100 before the value is passed as vLossPercent and divided by
                    ' 100 again, so SoilLossPercent is effectively used as a fraction. Example:
                    ' 0.015 becomes 1.5 and yields 1.5 percent of the cut area.
                    CurrentSettlement *= 100
                    '3) calculate the settlement and add to existing
                    If CurrentSettlement > 0.0# Then
                        ' Only a positive volume loss produces a trough. The consolidation step
                        ' below still runs when its option is on, and it uses this same value.
                        SetSettlementOnArrayPointsFromTunnelInstance2D(MyN, TI, CurrentSettlement, PT, DS.ProjectInfo, nP, DS, MyB, MySoils, tempUserCode, P3, DXPT)
                    End If
                    '3.2) apply settlement from consolidation
                    If DS.Staging(0).S(MyN).TunnelOpts.IncludeConsolidation Then
                        ' TimeC is requested for the span from the stage GetFistStageActivated
                        ' returns up to MyN. The permeability comes from the tunnel's section at
                        ' this stage.
                        Dim TimeC As Double = TI.GetStageConsolidationTimeAtStage(TI.GetFistStageActivated(DS.GetNumberOfStages), MyN, DS, P3.TunnelSections)
                        ' The consolidation option is read from Staging(0). Consolidation is added
                        ' tunnel by tunnel, before the shared drawdown pass.
                        Dim kTunnelPerm As Double = TI.GetPermeabilityAtStage(MyN, DS, P3.TunnelSections)
                        ' taken from article "ANALYSIS OF MOVEMENTS INDUCED BY TUNNELLING IN SOFT GROUND" (2003)
                        SetClayConsolidationSettlement2D(PT, TI, MyN, DS, MySoils, CurrentSettlement, kTunnelPerm, TimeC, P3, tempUserCode, DXPT)
                    End If
                End If
            Next
            '3) calculate settlement due to drawdown
            SetDrawDownSettlement2DBase(PT, DS.TunnelInstances, MyN, DS, MySoils, DZ, MyB, P3, ELWdrawDown)
            '5) return the array of points.
            CalculateTunnelSettlementsAtStage = PT
        End Function

        ''' <summary>
        ''' Surface points for stage MyN at spacing DX: the left surface of Staging(0), followed by
        ''' the right surfaces of Staging(0) through Staging(GetNumberOfWalls). The lists are simply
        ''' concatenated, so points from different surfaces may share X values.
        ''' </summary>
        Public Shared Function GenerateDSpointsForTunnelSettlement(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef DX As Double) As List(Of NODE)
            GenerateDSpointsForTunnelSettlement = New List(Of NODE)
            GenerateDSpointsForTunnelSettlement.AddRange(GenerateStageSurfacePointList(DS.Staging(0).S(MyN).SurfaceL, DX))
            For iwall As Integer = 0 To DS.GetNumberOfWalls
                GenerateDSpointsForTunnelSettlement.AddRange(GenerateStageSurfacePointList(DS.Staging(iwall).S(MyN).SurfaceR, DX))
            Next
        End Function
        ''' <summary>
        ''' Resamples a surface polyline at spacing DX, keeping every vertex; Z comes from
        ''' Find_VALinBetweenX and the polyline's Y. Counting restarts from the last added point on
        ''' each segment, so spacing resets at vertices. Example: vertices at X 0 and 12 with DX 5
        ''' give points at 0, 5, 10 and 12. X must increase; a vertex not to the right of the last
        ''' point is dropped.
        ''' </summary>
        Public Shared Function GenerateStageSurfacePointList(ByRef P() As Dpoint, ByRef DX As Double) As List(Of NODE)
            GenerateStageSurfacePointList = New List(Of NODE)
            Dim counter As Double
            Dim tempN As NODE
            GenerateStageSurfacePointList.Add(New NODE() With {.X = P(0).X, .Z = P(0).Y})
            counter = P(0).X
            For wN As Integer = 0 To P.GetUpperBound(0) - 1
                ' The next candidate is one step past the last point actually added, which may be
                ' the previous vertex.
                counter = GenerateStageSurfacePointList.Item(GenerateStageSurfacePointList.Count() - 1).X + DX
                Do While counter < P(wN + 1).X
                    If counter <= P(wN + 1).X Then
                        tempN = New NODE
                        tempN.X = counter
                        tempN.Z = Find_VALinBetweenX(counter, P(wN), P(wN + 1))
                        counter += DX
                        GenerateStageSurfacePointList.Add(tempN)
                    End If
                Loop
                If GenerateStageSurfacePointList.Item(GenerateStageSurfacePointList.Count - 1).X < P(wN + 1).X Then
                    GenerateStageSurfacePointList.Add(New NODE() With {.X = P(wN + 1).X, .Z = P(wN + 1).Y})
                End If
            Next
        End Function

        ''' <summary>
        ''' Merges each stored tunnel result into the settlement lines of that stage for every wall;
        ''' stages without a result are skipped.
        ''' </summary>
        Public Shared Sub SuperImposeOnDesignSectionSettlements(ByRef DS As DesignSection)

            'procedure
            '2) if tunnel settlement is not empty loop through stages.
            If DS.TunnelSettlementResults Is Nothing Then Exit Sub
            If DS.TunnelSettlementResults.Count = 0 Then Exit Sub

            '3) for every settlement determine the stage.
            For nS As Integer = 0 To DS.GetNumberOfStages
                ' Looks the result up by StageNumber, not by list position.
                Dim RES As TunnelSettlementResults2D = TunnelSettlementResults2D.GetObjectForStage(DS.TunnelSettlementResults, nS)

                If RES IsNot Nothing Then
                    '4) loop through the design section walls
                    For w As Integer = 0 To DS.GetNumberOfWalls
                        SuperImposeOnStageSettlements(DS.Staging(w).S(nS), RES)
                    Next w
                End If
            Next nS
        End Sub

        Public Shared Sub SuperImposeOnStageSettlements(ByRef ST As Stage, ByRef TR As TunnelSettlementResults2D)
            ' Index of the last trough point; a value below 1 means fewer than two points.
            Dim nP As Integer = TR.P.Count - 1
            'insert settlement
            If ST.SETTL_xy Is Nothing OrElse ST.SETTL_xy.GetUpperBound(0) = 0 OrElse Not ST.SETTL_Calculated Then
                ' No settlement line of the excavation at this stage (none, a single point, or one not computed by this
                ' analysis): the trough is the stage's settlement line, its points at the ground.
                If nP < 1 Then Exit Sub
                ReDim ST.SETTL_xy(nP), ST.SETTL_dv(nP), ST.SETTL_dH(nP)
                For n As Integer = 0 To nP
                    ST.SETTL_xy(n).X = TR.P(n).X
                    ST.SETTL_xy(n).Y = TR.P(n).Z
                    ST.SETTL_dv(n) = TR.P(n).Y
                    ' DXPT may be shorter than P, and the missing entries keep the 0 that ReDim
                    ' leaves.
                    If n < TR.DXPT.Count Then ST.SETTL_dH(n) = TR.DXPT(n)
                Next
                ' SETTL_nD holds the last index, not the count.
                ST.SETTL_nD = nP
                ' Extremes are recomputed over the whole new line.
                ST.SETTL_Max = ST.SETTL_dv.Max
                ST.SETTL_Min = ST.SETTL_dv.Min
                Exit Sub
            End If
            ' x0 and y0 form the trough as an X-to-settlement table for Find_VALatX.
            Dim x0(nP) As Double
            Dim y0(nP) As Double
            For n As Integer = 0 To nP
                x0(n) = TR.P(n).X
                y0(n) = TR.P(n).Y
            Next
            Dim MyV As Double = 0.0#
            'add to current settlement
            For n As Integer = 0 To ST.SETTL_xy.GetUpperBound(0)
                Dim DistIndx As Integer = 0
                ' Adds the trough value at each existing line X; points where Find_VALatX reports
                ' False keep their value. Max and Min are only widened, so extremes from before
                ' the merge remain.
                If Find_VALatX(x0, y0, ST.SETTL_xy(n).X, MyV, DistIndx) = True Then
                    ST.SETTL_dv(n) += MyV
                    ST.SETTL_Max = Math.Max(ST.SETTL_dv(n), ST.SETTL_Max)
                    ST.SETTL_Min = Math.Min(ST.SETTL_dv(n), ST.SETTL_Min)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Collects candidate settlement points along every network, skipping networks that return
        ''' Nothing. Returns Nothing for a null or empty list.
        ''' </summary>
        Public Shared Function ReturnSettlementPointsUtilityNetworkList(ByRef uL As List(Of UtilityNetwork), ByRef P3 As Project3D_Deep) As List(Of SettlementPoint)
            If uL Is Nothing Then Return Nothing
            If uL.Count = 0 Then Return Nothing

            ReturnSettlementPointsUtilityNetworkList = New List(Of SettlementPoint)
            For Each u As UtilityNetwork In uL
                Dim l As List(Of SettlementPoint) = ReturnSettlementPointsTunnelSegmentAlongDistance(u, P3)
                If l IsNot Nothing Then
                    ReturnSettlementPointsUtilityNetworkList.AddRange(l)
                End If
            Next
        End Function

        ''' <summary>
        ''' Generates lines of candidate points at stations along each segment with more than one
        ''' item. Stations on each leg start at 0.1 and step by min(leg/2, TunnelOffsetDL), raised
        ''' to MaxOffset for legs longer than 2·MaxOffset. A leg of 1000 with TunnelOffsetDL 50 and
        ''' MaxOffset 300 therefore steps 300 (stations 0.1, 300.1, 600.1, 900.1). Type 1 segments
        ''' also merge in stations where design sections cross. Each new batch goes to
        ''' RemoveDuplicateNodesInNewListPT with DL0F before being appended.
        ''' </summary>
        Public Shared Function ReturnSettlementPointsTunnelSegmentAlongDistance(ByRef u As UtilityNetwork, ByRef P3 As Project3D_Deep) As List(Of SettlementPoint)

            ' FromDX is both the point spacing across the alignment and the minimum gap for
            ' appending a section station past the last one. DX, twice FromDX, is the tolerance
            ' for treating a section station as already present.
            Dim FromDX As Double = P3.TunnelOffsetDX
            Dim DX As Double = P3.TunnelOffsetDX * 2.0#
            Dim DL0F As Double = 2.0#
            If P3.GeneralInfo.UnitSystem > 1 Then
                DL0F = 0.5
            End If

            If u.Items Is Nothing Then Return Nothing
            ReturnSettlementPointsTunnelSegmentAlongDistance = New List(Of SettlementPoint)

            'procedure for every segment in the network
            Dim LtemDX As Double = P3.TunnelOffsetDL
            ' AlongDX and OffsetDX are passed as the left and right offset factors of
            ' ReturnSettlementPointsTunnelItemSegmentAlongDistance, not as spacings.
            Dim AlongDX As Double = 5
            Dim OffsetDX As Double = 5
            ' Legs longer than twice MaxOffset (300, or 150 when UnitSystem is above 1) use at
            ' least MaxOffset as their station step.
            Dim MaxOffset As Double = 300
            If P3.GeneralInfo.UnitSystem > 1 Then MaxOffset = 150
            ' Passed as the stage index for the design-section lookup, so each section's result is
            ' taken at the smaller of MaxNumberOfStages and its own stage count.
            Dim maxB As Integer = P3.MaxNumberOfStages
            Dim Xpos As Double
            For Each ts As ItemLineSegment In u.Items
                If ts.Items.Count > 1 Then
                    ' Type 1 segments take their settlement from 2D design sections, so their
                    ' stations include the crossing points.
                    If ts.SettlementAnalysisType = 1 Then
                        '1) get list of station containing abscissa to create points
                        '1.1) Add X values along tunnel segment
                        Dim LstXvalTemp As New List(Of Double)
                        ' Stations are measured from each leg's own start, but all legs write into
                        ' one list. Step 2 therefore applies every station shorter than a leg to
                        ' that leg.
                        For m = 0 To ts.Items.Count - 2
                            Dim N1, N2 As New sNodeCl

                            N1 = ts.Items(m).N1.clone
                            N2 = ts.Items(m + 1).N1.clone

                            Dim BL As Double = Math.Sqrt((N2.x - N1.x) ^ 2 + (N2.y - N1.y) ^ 2)
                            Dim LtempDX As Double = LtemDX
                            Dim tempRDX = Math.Min(BL / 2.0#, LtempDX)
                            If BL > MaxOffset * 2 Then tempRDX = Math.Max(tempRDX, MaxOffset)
                            ' A For loop with a Double step includes the end BL only when a step
                            ' lands on it exactly.
                            For xpD = 0.1 To BL Step tempRDX
                                LstXvalTemp.Add(xpD)
                            Next
                        Next

                        Dim LtempXpos As New List(Of Integer)
                        Dim SectionXpos As New List(Of Double)
                        ' Also returns the crossing stations, in ascending order, through
                        ' SectionXpos. Returns Nothing when no section with results crosses.
                        LtempXpos = ReturnSortedIntersectingDesignSectionListWithXpos(ts, maxB, P3, SectionXpos)

                        '1.2) add X values of intersecting section
                        If LtempXpos IsNot Nothing Then
                            If SectionXpos IsNot Nothing Then
                                ' ListAddVal adjusts the section stations with FromDX before they
                                ' are matched.
                                ListAddVal(SectionXpos, FromDX)
                                For j As Integer = SectionXpos.Count - 1 To 0 Step -1
                                    Dim AddIntersection = True
                                    For m As Integer = 0 To LstXvalTemp.Count - 1
                                        ' A section station within tolerance DX of any existing
                                        ' station is not added again.
                                        If VAL_IsWithinTolerance(SectionXpos(j), LstXvalTemp(m), DX) Then
                                            AddIntersection = False
                                            Exit For
                                        End If
                                    Next
                                    If AddIntersection Then
                                        ' Stations more than FromDX beyond the current last one
                                        ' are appended. Others are inserted at the first pair of
                                        ' entries that strictly brackets them. Stations before the
                                        ' first entry, or within FromDX past the last, are not
                                        ' added.
                                        If SectionXpos(j) > LstXvalTemp.Item(LstXvalTemp.Count - 1) + FromDX Then
                                            LstXvalTemp.Add(SectionXpos(j))
                                        Else
                                            For m As Integer = 1 To LstXvalTemp.Count - 1
                                                If SectionXpos(j) > LstXvalTemp.Item(m - 1) And SectionXpos(j) < LstXvalTemp.Item(m) Then
                                                    LstXvalTemp.Insert(m, SectionXpos(j))
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    End If
                                Next
                            End If
                        End If

                        '2) get settlement points
                        For m = 0 To ts.Items.Count - 2
                            Dim N1, N2 As New sNodeCl

                            N1 = ts.Items(m).N1.clone
                            N2 = ts.Items(m + 1).N1.clone

                            Dim BL As Double = Math.Sqrt((N2.x - N1.x) ^ 2 + (N2.y - N1.y) ^ 2)
                            Dim LtempDX As Double = LtemDX
                            Dim tempRDX = Math.Min(BL / 2.0#, LtempDX)
                            If BL > MaxOffset * 2 Then tempRDX = Math.Max(tempRDX, MaxOffset)
                            For Each XPOS In LstXvalTemp
                                ' Only stations shorter than this leg generate points on it.
                                If XPOS < BL Then
                                    Dim TempSettPoint As List(Of SettlementPoint)
                                    ' P3.Borings(1) serves every leg; its first layer's EL sets
                                    ' the ground level of the points and the cover used for the
                                    ' offsets.
                                    TempSettPoint = ReturnSettlementPointsTunnelItemSegmentAlongDistance(ts.Items(m), ts.Items(m + 1), P3.Borings(1), XPOS, P3, AlongDX, OffsetDX, FromDX)
                                    SettlementPoint.RemoveDuplicateNodesInNewListPT(ReturnSettlementPointsTunnelSegmentAlongDistance, TempSettPoint, DL0F)
                                    If TempSettPoint IsNot Nothing Then
                                        ReturnSettlementPointsTunnelSegmentAlongDistance.AddRange(TempSettPoint)
                                    End If
                                End If
                            Next
                        Next
                    Else
                        'add settlement points in this line that are coming from the check
                        'the same as the 1D model in the vicinity of tunnel alignment
                        For m = 0 To ts.Items.Count - 2
                            Dim N1, N2 As New sNodeCl

                            N1 = ts.Items(m).N1.clone
                            N2 = ts.Items(m + 1).N1.clone

                            Dim BL As Double = Math.Sqrt((N2.x - N1.x) ^ 2 + (N2.y - N1.y) ^ 2)
                            Dim LtempDX As Double = LtemDX
                            Dim tempRDX = Math.Min(BL / 2.0#, LtempDX)
                            If BL > MaxOffset * 2 Then tempRDX = Math.Max(tempRDX, MaxOffset)

                            ' Segments not of type 1 use only the leg's own stations.
                            For xpD = 0.1 To BL Step tempRDX
                                If xpD < BL Then
                                    Dim TempSettPoint As List(Of SettlementPoint)
                                    TempSettPoint = ReturnSettlementPointsTunnelItemSegmentAlongDistance(ts.Items(m), ts.Items(m + 1), P3.Borings(1), xpD, P3, AlongDX, OffsetDX, FromDX)
                                    SettlementPoint.RemoveDuplicateNodesInNewListPT(ReturnSettlementPointsTunnelSegmentAlongDistance, TempSettPoint, DL0F)
                                    If TempSettPoint IsNot Nothing Then
                                        ReturnSettlementPointsTunnelSegmentAlongDistance.AddRange(TempSettPoint)
                                    End If
                                End If
                            Next

                        Next
                    End If
                End If
            Next
        End Function
        ''' <summary>
        ''' Builds one line of ground points through the station point, oriented by t1's DIR. Each
        ''' side reaches the offset factor times the cover (first-layer EL minus the station's z),
        ''' and at least MinOffset, with spacing DX. Every point gets Z equal to the boring's
        ''' first-layer EL.
        ''' </summary>
        Public Shared Function ReturnSettlementPointsTunnelItemSegmentAlongDistance(ByRef t1 As ItemLinePoint, ByRef t2 As ItemLinePoint, ByRef MyB As Boring, ByRef OffsetAlongL As Double, ByRef P3 As Project3D_Deep, ByRef OffsetLeftFactor As Double, ByRef OffsetRightFactor As Double, ByRef DX As Double) As List(Of SettlementPoint)
            Dim N1, N2 As New sNodeCl
            N1 = t1.N1.clone
            N2 = t2.N1.clone

            ' Plan length. A leg whose ends coincide gives 0, and the divisions by BL below then
            ' yield NaN coordinates.
            Dim BL As Double = Math.Sqrt((N2.x - N1.x) ^ 2 + (N2.y - N1.y) ^ 2)

            Dim Nc As New sNodeCl
            ' Places the station point by the plan fraction OffsetAlongL/BL. Z uses the same plan
            ' fraction, so it follows the straight grade between the two nodes.
            Nc.x = N1.x + OffsetAlongL * (N2.x - N1.x) / BL
            Nc.y = N1.y + OffsetAlongL * (N2.y - N1.y) / BL
            Nc.z = N1.z + OffsetAlongL * (N2.z - N1.z) / BL

            Dim SCLX As Double = t1.SCLX + OffsetAlongL * (t2.SCLX - t1.SCLX) / BL
            Dim SCLY As Double = t1.SCLY + OffsetAlongL * (t2.SCLY - t1.SCLY) / BL

            ' Each side reaches at least 60 from the alignment, or 20 when UnitSystem is above 1,
            ' even for shallow tunnels.
            Dim MinOffset As Double = 60.0#
            If P3.GeneralInfo.UnitSystem > 1 Then
                MinOffset = 20.0#
            End If
            ' Example: ground 100, tunnel 85 and factor 5 give −75 and 75. With a cover of 8, the
            ' products −40 and 40 are widened to −60 and 60.
            Dim OffsetLeft As Double = -OffsetLeftFactor * (MyB.MyLayers(1).EL - Nc.z)
            Dim OffsetRight As Double = OffsetRightFactor * (MyB.MyLayers(1).EL - Nc.z)
            OffsetLeft = Math.Min(OffsetLeft, -MinOffset)
            OffsetRight = Math.Max(OffsetRight, MinOffset)

            '1) find the angle between this segment and the x axes
            Dim thetaMIN As Double = FindAnglefromX(t1.DIR.x, t1.DIR.y, 0.0#, 0.0#)
            '2)
            Dim NLIST As New List(Of Node3D)
            ' Left half, from OffsetLeft up to 0; Math.Min keeps the last value from passing 0.
            For x As Double = OffsetLeft To 0.0# Step DX
                Dim N As New Node3D
                N.X = Math.Min(x, 0.0#)
                N.Y = 0.0#
                N.Z = MyB.MyLayers(1).EL
                NLIST.Add(N)
            Next
            ' Drops a 0 produced by the left loop, so the right loop's 0 is the only point on the
            ' alignment.
            If NLIST(NLIST.Count - 1).X = 0.0# Then NLIST.RemoveAt(NLIST.Count - 1)
            For x As Double = 0.0# To OffsetRight Step DX
                Dim N As New Node3D
                N.X = Math.Max(x, 0.0#)
                N.Y = 0.0#
                N.Z = MyB.MyLayers(1).EL
                NLIST.Add(N)
            Next

            Dim rY As Double = 0.0#
            Dim rX As Double = 0.0#
            ' Rotates by thetaMIN with rY and rX of 0 while the line still passes through the
            ' origin; Move_Coordinates then shifts it to Nc's plan position.
            Rotate_CoordinatesMult(NLIST, rY, rX, thetaMIN)
            Move_Coordinates(NLIST, Nc.x, Nc.y)

            ReturnSettlementPointsTunnelItemSegmentAlongDistance = New List(Of SettlementPoint)
            ' Z keeps the ground elevation taken from the boring's first layer.
            For Each N In NLIST
                Dim S As New SettlementPoint
                S.x = N.X
                S.y = N.Y
                S.z = N.Z
                ReturnSettlementPointsTunnelItemSegmentAlongDistance.Add(S)
            Next
        End Function
        ''' <summary>
        ''' First resets ELW0 and ELW on every point. Each network then adds volume-loss and
        ''' consolidation results and lowers ELW. Drawdown settlement is computed once at the end
        ''' from the final ELW, so a point lowered by several tunnels is settled once, at its lowest
        ''' level.
        ''' </summary>
        Public Shared Sub CalculateSettlementOnPointDueToTunnels3D(ByRef uL As List(Of UtilityNetwork), ByRef P3 As Project3D_Deep, ByRef MyN As Integer, ByRef PL As List(Of SettlementPoint))
            SetInitialWaterLevelsForPTS(PL, 0, MyN, P3)
            Dim DrawDownToBeExamined As Boolean
            ' uL must not be Nothing here, unlike in ReturnSettlementPointsUtilityNetworkList.
            For Each u As UtilityNetwork In uL
                CalculateSettlementOnPointDueToTunnel3D(u, P3, MyN, PL, DrawDownToBeExamined)
            Next
            ' Set by any segment pair that has drawdown properties at this stage.
            If DrawDownToBeExamined Then
                CalculateDrawDownSettlementPoints(PL, P3.Soils, P3)
            End If
        End Sub
        ''' <summary>
        ''' Dispatches each segment that is active at MyN and has at least two items. Type 0 walks
        ''' consecutive item pairs and applies volume loss, consolidation and water lowering with
        ''' its own formulas. Type 1 copies results from crossing 2D design sections. Other types
        ''' add nothing. DrawDownToBeExamined is only ever set to True here, never cleared.
        ''' </summary>
        Public Shared Sub CalculateSettlementOnPointDueToTunnel3D(ByRef u As UtilityNetwork, ByRef P3 As Project3D_Deep, ByRef MyN As Integer, ByRef PL As List(Of SettlementPoint), ByRef DrawDownToBeExamined As Boolean)
            ' LstDX and MaxOffset, both 5, are passed as the left and right offset factors.
            Dim LstDX As Double = 5.0#
            Dim MaxOffset As Double = 5.0#
            '1) loop through each tunnel segment
            Dim iL As Integer = -1

            For Each o As ItemLineSegment In u.Items
                iL += 1
                If iL = 31 And MyN = 19 Then
                    iL = iL
                End If
                If o.IsActive(MyN) Then
                    If o.Items IsNot Nothing Then
                        If o.Items.Count > 1 Then
                            Select Case o.SettlementAnalysisType
                                Case 0
                                    'ignores slope and makes the tunnel look like a polyline formed by lines connected end to end.
                                    For m = 0 To o.Items.Count - 2
                                        ' Pairs inactive at MyN are skipped individually, so a
                                        ' segment can be partly active.
                                        If o.IsActiveGeneral(MyN, o.Items(m), o.Items(m + 1)) Then
                                            ' Each end supplies its own stage properties, and both
                                            ' must exist.
                                            Dim t1 As ItemStageProperties = o.ReturnItemLinePointStagePropertiesWithSpecifiedVolumeLoss(MyN, o.Items(m))
                                            Dim t2 As ItemStageProperties = o.ReturnItemLinePointStagePropertiesWithSpecifiedVolumeLoss(MyN, o.Items(m + 1))
                                            If t1 IsNot Nothing And t2 IsNot Nothing Then
                                                Dim MyB1 As New Boring(False)
                                                ' Each end gets its own boring; when the
                                                ' nearest-boring path is used, it is shifted to the
                                                ' ground surface model.
                                                MyB1 = GetApplicableBoring(o, P3, o.Items(m), m, True)
                                                Dim MyB2 As New Boring(False)
                                                MyB2 = GetApplicableBoring(o, P3, o.Items(m + 1), m + 1, True)

                                                Dim V1 As Double = t1.ReturnVolumelossPercent
                                                Dim V2 As Double = t2.ReturnVolumelossPercent

                                                ' A trough is made when either end has volume loss.
                                                ' An end with zero produces an all-zero profile, and
                                                ' the interpolation tapers toward it.
                                                If V1 <> 0.0# Or V2 <> 0.0# Then
                                                    CalculateSettlementOnPointDueToTunnelItemLine(o.Items(m), o.Items(m + 1), MyB1, MyB2, PL, P3, LstDX, MaxOffset, V1, V2)
                                                End If

                                                'get consolidation settlements
                                                Dim st1 As ItemStageProperties = o.ReturnItemLinePointStagePropertiesWithSpecifiedConsolidationTime(MyN, o.Items(m))
                                                ' Consolidation uses its own stage lookup with the
                                                ' same V1 and V2, and needs both ends to report
                                                ' consolidation properties.
                                                Dim st2 As ItemStageProperties = o.ReturnItemLinePointStagePropertiesWithSpecifiedConsolidationTime(MyN, o.Items(m + 1))

                                                If st1 IsNot Nothing And st2 IsNot Nothing Then
                                                    CalculateSettlementConsolidationOnPointDueToTunnelItemLine(o.Items(m), o.Items(m + 1), MyN, st1, st2, P3, PL, V1, V2, o, MyB1, MyB2)
                                                End If

                                                '3) water level lowering
                                                Dim st1WL As ItemStageProperties = o.ReturnItemLinePointStagePropertiesWithSpecifiedDrawDownConditions(MyN, o.Items(m))
                                                Dim st2WL As ItemStageProperties = o.ReturnItemLinePointStagePropertiesWithSpecifiedDrawDownConditions(MyN, o.Items(m + 1))

                                                ' Drawdown lowers ELW now; the matching settlement
                                                ' waits until all networks are processed.
                                                If st1WL IsNot Nothing And st2WL IsNot Nothing Then
                                                    CalculateDrawDownDueToTunnelItemLine(o.Items(m), o.Items(m + 1), PL, P3, MyN, o)
                                                    DrawDownToBeExamined = True
                                                End If

                                            End If
                                        End If
                                    Next

                                ' Any exception in type 1 is swallowed, so a failure leaves PL
                                ' with whatever had already been added.
                                Case 1
                                    'determine 2D sections at with which to interfaces
                                    Try
                                        SetTunnelSegmentLineSegmentSettlementsFrom2D_DS(o, P3, MyN, PL)
                                    Catch ex As Exception
                                        MyN = MyN
                                    End Try

                            End Select
                        End If
                    End If

                End If
            Next


        End Sub
        ''' <summary>
        ''' Returns a boring for one alignment point. When the segment's GeoSectionTag resolves, a
        ''' boring generated at the point's plan length is placed at the point with Z at its first
        ''' layer's EL; if generation fails, P3.Borings(1) is returned. Otherwise the project boring
        ''' nearest in plan is copied. When OptAdjustForSurfaceEL is set and a surface DTM exists,
        ''' its layers are shifted so the first layer top matches the DTM at the point.
        ''' </summary>
        Public Shared Function GetApplicableBoring(ByRef tl As ItemLineSegment, ByRef P3 As Project3D_Deep, ByRef pt As ItemLinePoint, ByRef iPT As Integer, ByVal OptAdjustForSurfaceEL As Boolean) As Boring
            Dim MyCS As CrossSectionPlan = CrossSectionPlan.GetFromTag(tl.GeoSectionTag, P3.GeoSections)
            If MyCS IsNot Nothing Then
                Dim myX As Double = tl.GetPlanLengthAtPointIndex(iPT)
                Dim NewB As Boring = MyCS.GenerateBoringAtX(myX)
                If NewB Is Nothing Then
                    Return P3.Borings(1)
                Else
                    NewB.X = pt.N1.x
                    NewB.Y = pt.N1.y
                    NewB.Z = NewB.MyLayers(1).EL
                    Return NewB
                End If

            End If
            '2) interpolates from a boring set.
            Dim newBR As New Boring(True)
            ' Project borings are read from index 1 upward, and index 1 is copied first as the
            ' default.
            P3.Borings(1).CopyTo(newBR, False, False)

            If P3.Borings.Count = 1 Then Return newBR
            Dim minD As Double = Math.Sqrt((P3.Borings(1).X - pt.N1.x) ^ 2 + (P3.Borings(1).Y - pt.N1.y) ^ 2)
            Dim tempD As Double
            Dim myVal As Integer = 1
            ' Indices 2 to Count − 1 are compared by plan distance; ties keep the lower index.
            For nB = 2 To P3.Borings.Count - 1
                tempD = Math.Sqrt((P3.Borings(nB).X - pt.N1.x) ^ 2 + (P3.Borings(nB).Y - pt.N1.y) ^ 2)
                If tempD < minD Then
                    myVal = nB
                    minD = tempD
                End If
            Next
            If myVal > 1 Then
                P3.Borings(myVal).CopyTo(newBR, False, False)
            End If

            ' Only the nearest-boring path is adjusted, because generated borings return earlier.
            If OptAdjustForSurfaceEL Then
                Dim surfDtm As CalnotoCadMark2.Dtm.sDtm = P3.Surfaces3D(0).GetDtm
                If surfDtm IsNot Nothing Then
                    Dim ELSUR As Double = P3.GetElevationFromDTM(surfDtm, pt.N1.x, pt.N1.y, P3.Surfaces3D(0))
                    Dim ELTOP As Double
                    ELTOP = ELSUR
                    newBR.Z = ELTOP
                    ' Example: a DTM elevation of 105 and a first layer top of 100 give DIF 5, so
                    ' every layer from index 0 rises by 5 and thicknesses are kept.
                    Dim DIF As Double = newBR.Z - newBR.MyLayers(1).EL
                    For iL As Integer = 0 To newBR.MyLayers.Count - 1
                        newBR.MyLayers(iL).EL += DIF
                    Next
                End If
            End If

            Return newBR
        End Function
        ''' <summary>
        ''' Same nearest-in-plan search as GetApplicableBoring, without surface adjustment. Always
        ''' returns newBR, filled by CopyTo.
        ''' </summary>
        Public Shared Function GetClosestProjectBoring(ByRef P3 As Project3D_Deep, ByRef x As Double, ByRef y As Double) As Boring
            Dim newBR As New Boring(True)
            P3.Borings(1).CopyTo(newBR, False, False)

            If P3.Borings.Count = 1 Then Return newBR
            Dim minD As Double = Math.Sqrt((P3.Borings(1).X - x) ^ 2 + (P3.Borings(1).Y - y) ^ 2)
            Dim tempD As Double
            Dim myVal As Integer = 1
            For nB = 2 To P3.Borings.Count - 1
                tempD = Math.Sqrt((P3.Borings(nB).X - x) ^ 2 + (P3.Borings(nB).Y - y) ^ 2)
                If tempD < minD Then
                    myVal = nB
                    minD = tempD
                End If
            Next
            If myVal > 1 Then
                P3.Borings(myVal).CopyTo(newBR, False, False)
                Return newBR
            End If
            Return newBR
        End Function
        ''' <summary>
        ''' Adds one alignment leg's volume-loss effect to the points of PL inside the leg's plan
        ''' quadrilateral. Corners 0 and 1 lie on t1's DIR line at the left and right offsets,
        ''' corners 3 and 2 on t2's. Each end line carries a 2D profile from that end's cut section,
        ''' boring and loss percent. Each point reads both profiles at its relative position RAT
        ''' across the band and blends them: by angle when the end lines meet, linearly along the
        ''' alignment when they are parallel.
        ''' </summary>
        Public Shared Sub CalculateSettlementOnPointDueToTunnelItemLine(ByRef t1 As ItemLinePoint, ByRef t2 As ItemLinePoint, ByRef MyB1 As Boring, ByRef MyB2 As Boring, ByRef PL As List(Of SettlementPoint), ByRef P3 As Project3D_Deep, ByRef OffsetLeftFactor As Double, ByRef OffsetRightFactor As Double, ByRef VlossP1 As Double, ByRef VlossP2 As Double)
            Dim N1, N2 As New sNodeCl
            N1 = t1.N1.clone
            N2 = t2.N1.clone
            Dim BL As Double = Math.Sqrt((N2.x - N1.x) ^ 2 + (N2.y - N1.y) ^ 2)
            ' With zero plan length nothing is added.
            If BL = 0.0# Then Exit Sub

            ' Profile spacing DX and minimum half-width MinOffset: 5 and 60, or 1.5 and 20 when
            ' UnitSystem is above 1.
            Dim MinOffset As Double = 60.0#
            Dim DX As Double = 5.0#
            If P3.GeneralInfo.UnitSystem > 1 Then
                MinOffset = 20.0#
                DX = 1.5#
            End If

            Dim thetaMIN As Double = FindAnglefromX(N1, N2)

            ' The offset factors multiply the cover at each end (first-layer EL minus node z) and
            ' are widened to MinOffset, so deeper ends get wider bands.
            Dim OffsetLeft1 As Double = -OffsetLeftFactor * (MyB1.MyLayers(1).EL - N1.z)
            Dim OffsetRight1 As Double = OffsetRightFactor * (MyB1.MyLayers(1).EL - N1.z)
            OffsetLeft1 = Math.Min(OffsetLeft1, -MinOffset)
            OffsetRight1 = Math.Max(OffsetRight1, MinOffset)

            Dim OffsetLeft2 As Double = -OffsetLeftFactor * (MyB2.MyLayers(1).EL - N2.z)
            Dim OffsetRight2 As Double = OffsetRightFactor * (MyB2.MyLayers(1).EL - N2.z)
            OffsetLeft2 = Math.Min(OffsetLeft2, -MinOffset)
            OffsetRight2 = Math.Max(OffsetRight2, MinOffset)

            Dim SurfaceArea As New List(Of NODE)
            Dim EL1 As Double = MyB1.MyLayers(1).EL
            Dim EL2 As Double = MyB2.MyLayers(1).EL

            ' The corner order left-1, right-1, right-2, left-2 walks around the band; the
            ' PointInPolygon test below uses this order.
            SurfaceArea.Add(New NODE() With {.X = N1.x + t1.DIR.x * OffsetLeft1, .Y = N1.y + t1.DIR.y * OffsetLeft1, .Z = EL1})
            SurfaceArea.Add(New NODE() With {.X = N1.x + t1.DIR.x * OffsetRight1, .Y = N1.y + t1.DIR.y * OffsetRight1, .Z = EL1})

            SurfaceArea.Add(New NODE() With {.X = N2.x + t2.DIR.x * OffsetRight2, .Y = N2.y + t2.DIR.y * OffsetRight2, .Z = EL2})
            SurfaceArea.Add(New NODE() With {.X = N2.x + t2.DIR.x * OffsetLeft2, .Y = N2.y + t2.DIR.y * OffsetLeft2, .Z = EL2})

            'start the hunt for the points.
            Dim LstID As New List(Of SettlementPoint)
            ' Indices into PL of the points inside, so results are written back to the original
            ' items.
            Dim LstITargetPL As New List(Of Integer)
            Dim iStart As Integer = -1
            For Each SetPt In PL
                iStart += 1
                If PointInPolygon(SurfaceArea, SetPt.x, SetPt.y) Then
                    LstID.Add(SetPt)
                    LstITargetPL.Add(iStart)
                End If
            Next
            ' With no points inside, the profiles are not computed at all.
            If LstID.Count = 0 Then Exit Sub

            Dim CUT1 As PerimeterLine3D = t1.ReturnOuterCutSectionClone()
            Dim CUT2 As PerimeterLine3D = t2.ReturnOuterCutSectionClone()
            ' Passed as nP, giving 24 perimeter pieces as in the 2D section path.
            Dim maxB As Integer = 24
            '3) create points on surface 1 (left) 
            Dim PTsur1 As New List(Of SettlementPoint)
            Dim PTsur2 As New List(Of SettlementPoint)
            ' Both profiles run from the left corner to the right one, so a given RAT refers to
            ' the same side at both ends.
            PTsur1 = SettlementPoint.GenerateSettlementPointsAlongLinePlan(SurfaceArea(0), SurfaceArea(1), DX)
            PTsur2 = SettlementPoint.GenerateSettlementPointsAlongLinePlan(SurfaceArea(3), SurfaceArea(2), DX)

            ' thetaMIN, the alignment direction, is passed as the line angle, so distances in each
            ' profile are measured from the alignment-parallel line through each source.
            SetSettlementOnArrayPointsFromCutPerimeter2D(CUT1, VlossP1, PTsur1, P3.GeneralInfo, maxB, MyB1, P3.Soils, thetaMIN)
            SetSettlementOnArrayPointsFromCutPerimeter2D(CUT2, VlossP2, PTsur2, P3.GeneralInfo, maxB, MyB2, P3.Soils, thetaMIN)


            'create DXPL for each surface
            Dim Theta1 As Double = FindAnglefromX(SurfaceArea(0), SurfaceArea(1))
            ' Angles of the two end lines, used for interpolation and for the direction of
            ' horizontal movement.
            Dim Theta2 As Double = FindAnglefromX(SurfaceArea(3), SurfaceArea(2))

            Dim M1, M2 As Double
            Dim m1_INF As Double
            Dim m2_INF As Double

            ' A vertical end line has no finite slope; an m_INF of −1 flags it for
            ' LinesInfiniteIntersect instead of M.
            If Math.Cos(Theta1) <> 0.0# Then
                M1 = Math.Tan(Theta1)
            Else
                m1_INF = -1.0#
            End If
            If Math.Cos(Theta2) <> 0.0# Then
                M2 = Math.Tan(Theta2)
            Else
                m2_INF = -1.0#
            End If
            Dim Cs1 As Double = Math.Cos(Theta1)
            Dim Ss1 As Double = Math.Sin(Theta1)
            Dim Cs2 As Double = Math.Cos(Theta2)
            Dim Ss2 As Double = Math.Sin(Theta2)

            '2) create intersection point
            Dim pINT As NODE
            ' INTR is True when the two end lines, extended, meet at pINT. Parallel end lines take
            ' the Else branch.
            Dim INTR As Boolean = LinesInfiniteIntersect(SurfaceArea(0).X, SurfaceArea(0).Y, M1, m1_INF, SurfaceArea(3).X, SurfaceArea(3).Y, M2, m2_INF, pINT.X, pINT.Y)

            'create DXPL for each surface
            Dim DXPL1(), DDXPL1_DY(), DDXPL1_DDY() As Double
            Dim DXPL2(), DDX2PL2_DY(), DDY2PL2_DDY() As Double
            ' Turns each profile into tables read by Find_VALatX: DXPL is the abscissa compared
            ' with RAT, DDXPL1_DY holds vertical values and DDXPL1_DDY horizontal ones.
            SettlementPoint.GenerateRatioPointsFromStartLinearPlan(PTsur1, DXPL1, DDXPL1_DY, DDXPL1_DDY)
            SettlementPoint.GenerateRatioPointsFromStartLinearPlan(PTsur2, DXPL2, DDX2PL2_DY, DDY2PL2_DDY)


            'finish filling in points
            If INTR Then
                'establish angle
                Dim Theta11 As Double = FindAnglefromX(pINT, SurfaceArea(0))
                Dim Theta22 As Double = FindAnglefromX(pINT, SurfaceArea(3))
                Dim deltaTHETA As Double = Theta22 - Theta11
                ' Equal angles would make the share divide by zero, so nothing is added in that
                ' case.
                If Theta11 <> Theta22 Then
                    'check all the points
                    For Each iT As Integer In LstITargetPL
                        Dim pT As NODE
                        pT = New NODE
                        pT.X = PL(iT).x
                        pT.Y = PL(iT).y
                        Dim VertexL As Double
                        Dim VertexDIR As Double
                        VertexL = Node_Distance(pINT, pT)
                        ' Direction from pINT through the point; the ray along it crosses both
                        ' side edges of the band.
                        VertexDIR = FindAnglefromX(pINT, pT)
                        Dim R1, R2 As NODE
                        ' R1 lies on the left edge (corners 0–3) and R2 on the right edge (corners
                        ' 1–2).
                        VectorLineSegmentIntersect(pT, VertexDIR, SurfaceArea(0), SurfaceArea(3), R1, False)
                        VectorLineSegmentIntersect(pT, VertexDIR, SurfaceArea(1), SurfaceArea(2), R2, False)
                        Dim LenLine As Double = Node_DistancePlan(R2, R1)
                        If LenLine > 0.0# Then
                            Dim Rx As Double = Node_DistancePlan(R1, pT)
                            ' RAT is the point's fractional position from the left edge to the
                            ' right one, matching the profile tables. Example: edges 120 apart
                            ' with the point 30 from R1 give RAT 0.25.
                            Dim RAT As Double = Rx / LenLine
                            'find vloss for the current point on the vertex line
                            Dim DistIndx As Integer
                            Dim Vloss1, Vloss2 As Double
                            DistIndx = 0
                            Find_VALatX(DXPL1, DDXPL1_DY, RAT, Vloss1, DistIndx)
                            DistIndx = 0
                            Find_VALatX(DXPL2, DDX2PL2_DY, RAT, Vloss2, DistIndx)
                            ' Example: Theta11 0.20, Theta22 0.40 and VertexDIR 0.25 give a share
                            ' of 0.25, so profile values 10 and 20 add 12.5.
                            PL(iT).DV += (Vloss1 + (Vloss2 - Vloss1) * Math.Abs((VertexDIR - Theta11) / deltaTHETA))


                            DistIndx = 0
                            Dim DX1, DX2, DDX As Double
                            Find_VALatX(DXPL1, DDXPL1_DDY, RAT, DX1, DistIndx)
                            DistIndx = 0
                            Find_VALatX(DXPL2, DDY2PL2_DDY, RAT, DX2, DistIndx)
                            DDX = DX1 + (DX2 - DX1) * Math.Abs((VertexDIR - Theta11) / deltaTHETA)
                            ' The horizontal magnitude is split into x and y using the end-line
                            ' directions mixed by RAT.
                            PL(iT).DX += DDX * (Cs1 + RAT * (Cs2 - Cs1))
                            PL(iT).DY += DDX * (Ss1 + RAT * (Ss2 - Ss1))
                        End If

                    Next
                End If
            Else
                ' With parallel end lines, each point is projected onto the alignment through N1,
                ' and V_DIST / BL is the second profile's share. Example: BL 50, V_DIST 20 and
                ' values 10 and 20 add 14.
                For Each iT As Integer In LstITargetPL
                    Dim pT As NODE
                    pT = New NODE
                    Dim V_DIST As Double
                    Dim proj_point As Boolean = FindProjectionPointToLine(N1.y, N1.x, thetaMIN, PL(iT).x, PL(iT).y, pT.X, pT.Y)
                    If proj_point Then
                        V_DIST = Math.Sqrt((pT.X - N1.x) ^ 2 + (pT.Y - N1.y) ^ 2)
                        ' Direction from the projection foot to the point; the ray along it
                        ' locates both band edges.
                        Dim projTheta As Double = FindAnglefromX(pT.X, pT.Y, PL(iT).x, PL(iT).y)
                        Dim R1, R2 As NODE
                        VectorLineSegmentIntersect(pT, projTheta, SurfaceArea(0), SurfaceArea(3), R1, False)
                        VectorLineSegmentIntersect(pT, projTheta, SurfaceArea(1), SurfaceArea(2), R2, False)
                        Dim LenLine As Double = Node_DistancePlan(R2, R1)
                        Dim Ppoint As NODE
                        Ppoint = New NODE
                        Ppoint.X = PL(iT).x
                        Ppoint.Y = PL(iT).y
                        If LenLine > 0.0# Then
                            Dim Rx As Double = Node_DistancePlan(R1, Ppoint)
                            Dim RAT As Double = Rx / LenLine
                            'find vloss for the current point on the vertex line
                            Dim DistIndx As Integer
                            Dim Vloss1, Vloss2 As Double
                            DistIndx = 0
                            Find_VALatX(DXPL1, DDXPL1_DY, RAT, Vloss1, DistIndx)
                            DistIndx = 0
                            Find_VALatX(DXPL2, DDX2PL2_DY, RAT, Vloss2, DistIndx)
                            PL(iT).DV += (Vloss1 + (Vloss2 - Vloss1) * V_DIST / BL)


                            DistIndx = 0
                            Dim DX1, DX2, DDX As Double
                            Find_VALatX(DXPL1, DDXPL1_DDY, RAT, DX1, DistIndx)
                            DistIndx = 0
                            Find_VALatX(DXPL2, DDY2PL2_DDY, RAT, DX2, DistIndx)
                            DDX = DX1 + (DX2 - DX1) * V_DIST / BL
                            ' Uses Cs1 and Ss1 alone, since the end lines are parallel in this
                            ' branch.
                            PL(iT).DX += DDX * (Cs1)
                            PL(iT).DY += DDX * (Ss1)
                        End If
                    End If
                Next
            End If

        End Sub
        ' calculations have been performed in 2D so far...
        'therefore all the DL's computed are projections on the horizontal plane
        Public Shared Sub SetSettlementOnArrayPointsFromCutPerimeter2D(ByRef CUT As PerimeterLine3D, ByRef vLossPercent As Double, ByRef PT As List(Of SettlementPoint), ByRef MyI As ProjectInformation, ByRef nP As Integer, ByRef MyB As Boring,
                                                                       ByRef MySoils() As Soil, ByRef LineAngleRad As Double)
            ' Volume-loss profile along a line of 3D points PT for one 3D cut section. The cut
            ' perimeter is split into about nP point sources carrying equal lost area per length.
            ' Each PT point above a source adds that source's Gaussian trough to DV and its
            ' horizontal movement to DX. Distances are measured in plan from the line at
            ' LineAngleRad through each source, so the profile is read across the alignment. DY is
            ' not touched.
            Dim Asett As Double = 0.0#
            Dim Perimeter As Double = 10.0#
            Dim Vloss As Double
            Dim PTsurf As New List(Of NODE)
            '1) calculate total area
            If CUT Is Nothing Then Exit Sub
            Asett = CUT.ReturnElevationArea
            ' A cut with zero elevation area adds nothing.
            If Asett = 0.0# Then Exit Sub

            '2) get total critical perimeter
            Perimeter = CUT.ReturnPerimeterLength(True)
            '3) subdivide the area in increments
            Vloss = Asett * vLossPercent / 100.0#

            'this is the length dL of each point on the line
            Dim DX As Double = Perimeter / nP

            Dim rPTsur As New List(Of Double)

            For n As Integer = 0 To CUT.PT.Count - 2
                ' An edge counts as zero length only if all three coordinates match, and pieces
                ' are split by the full 3D edge length.
                If CUT.PT(n).X <> CUT.PT(n + 1).X Or CUT.PT(n).Y <> CUT.PT(n + 1).Y Or CUT.PT(n).Z <> CUT.PT(n + 1).Z Then
                    '3.1) calculate the number of points to fit in the 
                    Dim Length As Double = Math.Sqrt((CUT.PT(n).X - CUT.PT(n + 1).X) ^ 2 + (CUT.PT(n).Y - CUT.PT(n + 1).Y) ^ 2 + (CUT.PT(n).Z - CUT.PT(n + 1).Z) ^ 2)
                    Dim ex As Integer = CInt(Length / DX)
                    ex = Math.Max(ex, 1)
                    Dim nDX As Double = Length / ex
                    '3.2) calculate points and volume loss
                    For m As Integer = 1 To ex
                        Dim FromL As New NODE
                        FromL.X = CUT.PT(n).X + (m - 0.5) * (CUT.PT(n + 1).X - CUT.PT(n).X) / ex
                        FromL.Y = CUT.PT(n).Y + (m - 0.5) * (CUT.PT(n + 1).Y - CUT.PT(n).Y) / ex
                        FromL.Z = CUT.PT(n).Z + (m - 0.5) * (CUT.PT(n + 1).Z - CUT.PT(n).Z) / ex

                        PTsurf.Add(FromL)
                        rPTsur.Add(nDX * Vloss / Perimeter)
                    Next m
                End If
            Next n

            Dim phiSurff As New List(Of Double)
            Dim cSurf As New List(Of Double)
            For Each p As NODE In PTsurf
                ' Soil at each source comes from the boring layer at the source elevation, with
                ' the index clamped to at least 1, then mapped through LayerIndx into MySoils.
                Dim iL As Integer = MyB.LayerIndexAtEL(p.Z)
                iL = Math.Max(iL, 1)
                iL = MyB.MyLayers(iL).LayerIndx
                phiSurff.Add(RAD(MySoils(iL).FR))
                cSurf.Add(0.0#)
            Next

            'calculate soil properties at each point
            '5) calculate settlements at each point in PT
            Dim PHI_RAD As Double
            Dim iI As Double
            Dim DZ As Double
            Dim Smax As Double
            Dim tempV As Double
            Dim Svert As Double
            Dim SD As Double

            For n As Integer = 0 To PTsurf.Count - 1
                For i As Integer = 0 To PT.Count - 1
                    Try
                        ' Plan distance from the point to the line at LineAngleRad through the
                        ' source; a point on that line gets 0, the trough peak.
                        Dim Distance = PointDistanceToLine(PTsurf(n).X, PTsurf(n).Y, LineAngleRad, PT(i).x, PT(i).y)

                        ' Only sources below the point contribute.
                        DZ = PT(i).z - PTsurf(n).Z
                        If DZ > 0.0# Then
                            PHI_RAD = phiSurff.Item(n)
                            iI = TunnelSettlementCalculator.Settlement_iI(DZ, PHI_RAD)
                            tempV = rPTsur.Item(n)
                            Smax = TunnelSettlementCalculator.Smax_Tunnel(tempV, iI)
                            SD = Smax * MyI.ConvLD
                            Dim R0 As Double = 0.1
                            PHI_RAD = phiSurff.Item(n)
                            Dim Ci = cSurf.Item(n)
                            tempV = TunnelSettlementCalculator.Settlement_atX(SD, PHI_RAD, DZ, Distance, R0, Ci)
                            Svert = tempV
                            ' DV accumulates over all sources, both ends and all tunnels.
                            PT(i).DV += Svert
                            '4.5 Calculate Horizontal settlement
                            tempV = rPTsur.Item(n)
                            ' Distance is passed unsigned, so the direction is set below from the
                            ' side of the point rather than by the formula.
                            tempV = TunnelSettlementCalculator.DX_dueToVolumeLoss(tempV, Distance, DZ, iI)
                            SD = tempV * MyI.ConvLD
                            ' Points left of the line through the source move by +|SD| in DX,
                            ' others by −|SD|. DX is a signed value along the profile; the leg
                            ' interpolation later turns it into x and y with the end-line
                            ' directions.
                            Dim isToTheLeft As Boolean = PointIsLeft(PTsurf(n), LineAngleRad, New NODE With {.X = PT(i).x, .Y = PT(i).y})
                            If isToTheLeft Then
                                PT(i).DX += Math.Abs(SD)
                            Else
                                PT(i).DX += -Math.Abs(SD)
                            End If
                        End If
                    Catch ex As Exception
                        i = i
                    End Try
                Next
            Next
        End Sub
        ''' <summary>
        ''' Adds drawdown settlement to every point whose ELW differs from ELW0 after rounding to 2
        ''' decimals. It uses the nearest project boring, the point's own BottomModel as the lowest
        ''' level, and slices of 1 (0.5 when UnitSystem is above 1).
        ''' </summary>
        Public Shared Sub CalculateDrawDownSettlementPoints(ByRef PL As List(Of SettlementPoint), ByRef MySoils() As Soil, ByRef P3 As Project3D_Deep)
            Dim EL_WL As Double
            Dim SVE As Double
            Dim bottom_comp As Double = 1.0#
            If P3.GeneralInfo.UnitSystem > 1 Then
                bottom_comp = 0.5
            End If

            ' The value g of design section 0's first water entry is passed as gw for every point.
            EL_WL = P3.DesignSections(0).Water(0).g
            For Each p As SettlementPoint In PL
                If Math.Round(p.ELW, 2) <> Math.Round(p.ELW0, 2) Then
                    Dim MyB As New Boring(False)
                    MyB = GetClosestProjectBoring(P3, p.x, p.y)
                    SVE = DrawDownSettlement(MyB, EL_WL, p.z, p.ELW0, p.ELW, MySoils, p.BottomModel, P3.GeneralInfo, bottom_comp)
                    p.DV += SVE
                End If
            Next
        End Sub

        ''' <summary>
        ''' Consolidation settlement for one tunnel on a 2D section, using the section's boring, or
        ''' in custom line mode the boring that the layer lines make at the tunnel axis.
        ''' </summary>
        Public Shared Sub SetClayConsolidationSettlement2D(ByRef PT As List(Of NODE), ByRef T As TunnelInstance, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MySoils() As Soil, ByRef VlossPercent As Double, ByRef kTunnelPerm As Double, ByRef TimeC As Double, ByRef P3 As Project3D_Deep, ByRef tempUserCode As General_SoilCode, ByRef DXPT As List(Of Double))
            ' Starts from a copy of the section's boring; custom line mode replaces it with the
            ' boring that BoringAtX gives at the tunnel's X.
            Dim MyB As New Boring(False)
            P3.Borings(DS.BoringIndex).CopyTo(MyB, False, False)

            If DS.UseCustomLineMode Then MyB = DS.BoringAtX(T.x, MyN, MySoils, P3.Borings, P3)

            SetClayConsolidationSettlement2DBase(PT, T, MyN, DS, MySoils, VlossPercent, kTunnelPerm, TimeC, P3, tempUserCode, MyB, DXPT)
        End Sub
        ''' <summary>
        ''' Clay consolidation trough for one tunnel on a 2D section, added to PT through MoveNode
        ''' and to DXPT. It applies only when the water stands at or above the crown and the soils
        ''' at crown, mid-height and invert are all clay. An empirical, time-dependent magnitude is
        ''' derived from tunnel size, clay thickness, permeabilities and loss percent. It is spread
        ''' over X as a bell-shaped vertical curve and an odd horizontal curve, both centred on the
        ''' tunnel's X.
        ''' </summary>
        Public Shared Sub SetClayConsolidationSettlement2DBase(ByRef PT As List(Of NODE), ByRef T As TunnelInstance, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MySoils() As Soil, ByRef VlossPercent As Double, ByRef kTunnelPerm As Double, ByRef TimeC As Double, ByRef P3 As Project3D_Deep, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef DXPT As List(Of Double))
            Dim Asett As Double = 0.0#
            Dim Perimeter As Double = 10.0#
            Dim Vloss As Double
            Dim PTsurf As New List(Of NODE)
            '1) calculate total area
            Dim CUT As PerimeterLine = GetTunnelOuterPerimeter(T, MyN)
            If CUT Is Nothing Then Exit Sub
            ' Crown and invert elevations are the perimeter's extreme Y values.
            Dim EL_TOP_TUN As Double = CUT.GetMaxY
            Dim EL_BOT_TUN As Double = CUT.GetMinY
            Dim WLindx As Integer
            Dim EL_WL As Double = Water_EL(MyN, T.x, DS, WLindx)
            ' Water below the crown means no consolidation.
            If EL_WL < EL_TOP_TUN Then Exit Sub
            '1) get top layer EL.
            Dim ELIndx As Integer = MyB.LayerIndexAtEL(EL_TOP_TUN)
            'get general soil condition (over three points, ground surface, tunnel crown, tunnel invert.
            Dim ELINDX0, ELINDX1, ELINDX2 As Integer

            ' ELIndx, ELINDX0 and ELINDX1 are the layers at the crown, mid-height and invert.
            ELINDX0 = MyB.LayerIndexAtEL(0.5 * (EL_TOP_TUN + EL_BOT_TUN))
            ELINDX1 = MyB.LayerIndexAtEL(EL_BOT_TUN)

            Dim iSOIL As Integer = MyB.MyLayers(ELIndx).LayerIndx
            Dim iSOIL0 As Integer = MyB.MyLayers(ELINDX0).LayerIndx
            Dim iSOIL1 As Integer = MyB.MyLayers(ELINDX1).LayerIndx
            ' All three must be clay; any other type ends the method without adding anything.
            If MySoils(iSOIL0).SoilType <> SoilType.CLAY Then Exit Sub
            If MySoils(iSOIL1).SoilType <> SoilType.CLAY Then Exit Sub
            If MySoils(iSOIL).SoilType <> SoilType.CLAY Then Exit Sub

            'loop upword from ELINDEX0
            Dim Nlay As Integer = ELIndx
            ' clDEPTH1 is the height from the crown up to the lower of the water level and the top
            ' of the clay: the crown's layer and the clay layers right above it.
            Dim clDEPTH1 As Double = Math.Min(EL_WL, MyB.MyLayers(ELIndx).EL) - EL_TOP_TUN
            ' Walks upward from the crown layer while layers stay clay, keeping the largest height
            ' between the crown and the lower of water level and layer EL. Example: crown 90,
            ' water 98, crown layer EL 95 and clay above with EL 100 give heights 5 and 8, so
            ' clDEPTH1 is 8.
            For iL As Integer = ELIndx To 1 Step -1
                If MySoils(MyB.MyLayers(iL).LayerIndx).SoilType <> SoilType.CLAY Then Exit For
                'it's a clay layer
                Nlay = iL
                clDEPTH1 = Math.Max(clDEPTH1, Math.Min(EL_WL, MyB.MyLayers(iL).EL) - EL_TOP_TUN)
            Next

            'Kx,Kz. coefficient of lateral earth pressure and coefficient of poisson porosity??
            'Porosity = VoidVolume/TotalVolume= e/(1+e) 'Ys,e,w,G,Yw
            Asett = CUT.CalculateArea
            '2) get total critical perimeter
            Perimeter = Region_Perimeter(CUT.pt, True)
            '3) subdivide the area in increments
            Vloss = Asett * VlossPercent / 100.0#
            'calculate settlement with empirical formula.
            ' taken from article "ANALYSIS OF MOVEMENTS INDUCED BY TUNNELLING IN SOFT GROUND" (2003)
            Dim VssP As Double = VlossPercent / 100.0#
            ' Equivalent diameter, 4·area/perimeter; for a circle of diameter 6 it gives
            ' 4·28.27/18.85 = 6.
            Dim DXST As Double = Asett * 4 / Perimeter
            'this is meant to be a weighted average of the  Permiability of all the ground 
            Dim K1, K2, K3 As Double
            ' Each soil contributes sqrt(Kx·Kz), and KP is the plain mean of the three.
            K1 = Math.Sqrt(MySoils(iSOIL).Kx * MySoils(iSOIL).Kz)
            K2 = Math.Sqrt(MySoils(iSOIL0).Kx * MySoils(iSOIL0).Kz)
            K3 = Math.Sqrt(MySoils(iSOIL1).Kx * MySoils(iSOIL1).Kz)
            Dim KP As Double = (K1 + K2 + K3) / 3
            '
            Dim OCR As Double = (MySoils(iSOIL).GetEatSVE(MyB.OCR(ELIndx), _
                                DS.SVE_DS(0, T.x, EL_TOP_TUN, MyB, True, MySoils, DS, True, tempUserCode, True, P3.Slabs, P3)) _
                                + MySoils(iSOIL0).GetEatSVE(MyB.OCR(ELINDX0), _
                                                  DS.SVE_DS(0, T.x, 0.5 * (EL_TOP_TUN + EL_BOT_TUN), MyB, True, MySoils, DS, True, tempUserCode, True, P3.Slabs, P3)) _
                                + MySoils(iSOIL1).GetEatSVE(MyB.OCR(ELINDX1), _
                                                  DS.SVE_DS(0, T.x, EL_BOT_TUN, MyB, True, MySoils, DS, True, tempUserCode, True, P3.Slabs, P3))) / 3.0#
            ' secondary compression
            Dim CR As Double = 0.2 'compression ratio?? = st/sv

            'empirical consolidation coefficient (from equation)
            Dim Cs As TunnelSection = TunnelSection.ReturnBasedOnTag(T.SectionTag, P3.TunnelSections)
            'reminder: consolidation coefficient is proportional to permeability 'But it must be divided by the bulk density and the coefficient of compressibility

            Dim bulkDensity = DS.Water(0).g * DS.ProjectInfo.ConvG ' = air density if not submerged, but buoyant if submerged
            ' CV comes from the tunnel permeability, the density term and a CR of 0.2.
            Dim CV = kTunnelPerm / (bulkDensity * CR)

            'opposite procedure with a realistic setlement (unknown settlement and information about time taken to reach that point) 
            'Step 1: Calculate the time TSS:
            Dim TSS As Double = DXST * CV * bulkDensity / (2 * KP) * Math.Log(2 * clDEPTH1 / DXST + 1)
            'Step 2: Calculate correction factor m: 
            Dim m As Double '=1/(1+(1.4/TSS)) 
            ' m rises from 0 toward 1 with TSS: TSS 1.4 gives 0.5 and TSS 14 about 0.91. A TSS of
            ' 0 gives an infinite intermediate and m = 0.
            m = 1 / (1 + (1.4 / TSS))

            ' LP is the cover from Y_SurfaceGeneral at the tunnel X down to the crown.
            Dim LP As Double = Y_SurfaceGeneral(MyN, T.x, DS, P3) - EL_TOP_TUN

            '2D compensation variation for tunnel R(theta)
            Dim SMR_MIN As Double = 4.4 * VssP
            ' SMRT moves from a loss-based minimum toward a cover-based maximum as m grows.
            ' Example: VssP 0.01 and LP/DXST 2 give SMR_MIN 0.044 and SMR_MAX −0.342, so with m
            ' 0.5 SMRT is −0.149.
            Dim SMR_MAX As Double = -0.25 - 0.046 * LP / DXST

            Dim SMCB_MIN As Double = 1.8 * VssP
            ' With the same inputs, SMCB_MIN is 0.018 and SMCB_MAX 0.07, so with m 0.5 SMCTB is
            ' 0.044.
            Dim SMCB_MAX As Double = 0.12 - 0.025 * LP / DXST

            Dim SMRT As Double = SMR_MIN + m * (SMR_MAX - SMR_MIN)
            Dim SMCTB As Double = SMCB_MIN + m * (SMCB_MAX - SMCB_MIN)
            ' ZLT is the water height above the tunnel mid-height.
            Dim ZLT As Double = EL_WL - 0.5 * (EL_TOP_TUN + EL_BOT_TUN)
            ' RS and RST share one scale, 5·DXST·ZLT·bulkDensity/OCR·ConvLD, and differ only in
            ' SMRT versus SMCTB. RS may be negative.
            Dim RS As Double = 5.0# * DXST * ZLT * bulkDensity * SMRT / OCR * DS.ProjectInfo.ConvLD 'settlement
            Dim RST As Double = 5.0# * DXST * ZLT * bulkDensity * SMCTB / OCR * DS.ProjectInfo.ConvLD 'settlement

            ' TimeC is multiplied by 86400 (24·3600) before forming the time factor TC.
            Dim TC As Double = OCR * KP * (TimeC * 24 * 3600.0#) / (clDEPTH1 ^ 2 * bulkDensity)

            Dim NT As Double = 1.0# / 2.0#
            Dim NRT As Double
            Dim W As Double
            ' A negative RS selects NRT 0.5 with W 0.8. Otherwise NRT grows with cover (LP/DXST 2
            ' gives 0.23) and W is 1.
            If RS < 0.0# Then
                NRT = 1.0# / 2.0#
                W = 0.8
            Else
                NRT = 0.12 + 0.055 * LP / DXST
                W = 1.0#
            End If

            'normalized settlement
            Dim RSN As Double = 1.0# - 2.0# / 3.0# * Math.Exp(Math.Log(1.5#) - 3 * NRT * TC ^ W)
            ' Since (2/3)·1.5 = 1, RSN equals 1 − exp(−3·NRT·TC^W): 0 at TC 0 and rising toward 1.
            ' Example: NRT 0.5, W 1 and TC 1 give 1 − exp(−1.5) ≈ 0.78.
            Dim RSvert As Double = RSN * RS
            ' The vertical magnitude is made positive, while RSHor keeps its sign.
            RSvert = Math.Abs(RSvert)
            Dim RSHor As Double = RSN * RST

            '2D compensation variation for tunnel R(theta)
            Dim SMC_MGR As Double = -0.004
            ' SMC_MGR is −0.004, or 0.1 once TSS reaches 0.1.
            If TSS >= 0.1 Then SMC_MGR = 0.1

            ' With SMC_MGR 0.1, SMC_R = e^0.1·(−0.8/1.2) + 1 ≈ 0.263; with −0.004 it is about
            ' −0.012. Either way VT at dist 0 equals RSvert, because the denominator there becomes
            ' SMC_R.
            Dim SMC_R As Double = Math.E ^ SMC_MGR * (2 * SMC_MGR - 1) / (2 * SMC_MGR + 1) + 1
            ' Width scale SMV_R·UJ; for example, VssP 0.01 gives SMV_R 0.794.
            Dim SMV_R As Double = 0.8 - 0.6 * VssP
            Dim UZ_top As Double = Y_Surface(MyN, T.x, DS, P3)  ' = tunnelling height.
            ' UJ is the height from the tunnel mid-height up to Y_Surface at the tunnel's X. bJ is
            ' 0.7 of it, or all of it when TSS is at least 0.1.
            Dim UJ As Double = UZ_top - 0.5 * (EL_TOP_TUN + EL_BOT_TUN)
            Dim bJ As Double = 0.7 * UJ
            If TSS >= 0.1 Then bJ = UJ
            Dim dist As Double
            Dim xR As Double
            Dim VT As Double
            Dim vj As Double
            Dim DX As Double
            xR = T.x
            ' Every point gets a value, with no depth check, unlike the volume-loss path.
            For i As Integer = 0 To PT.Count - 1
                dist = Math.Abs(PT(i).X - xR)
                ' vj is positive for points with smaller X than the tunnel, so they receive
                ' horizontal movement with the sign of RSHor.
                vj = xR - PT(i).X

                VT = SMC_R * RSvert / (SMC_R - 1 + Math.Exp(SMC_MGR * (dist / (SMV_R * UJ)) ^ 2))
                ' Zero at the axis, and equal to RSHor times the sign of vj at dist = bJ, where
                ' the expression becomes 3·bJ²·RSHor·bJ/(3·bJ³).
                DX = 3 * bJ ^ 2 * RSHor * vj / (Math.Abs(dist) ^ 3 + 2 * bJ ^ 3)
                DXPT(i) += DX 'intended leftward

                ' The vertical amount goes to MoveNode in the same way as the volume-loss trough.
                MoveNode(PT(i), 0.0#, VT)
            Next
        End Sub
        ''' <summary>
        ''' Consolidation for one alignment leg. For each end it finds the tunnel section (the
        ''' point's tag first, then the segment's), the permeability at stage MyN and the total
        ''' consolidation time. It then delegates with offset factors of 15 and a reset soil code.
        ''' Any exception, such as reading Permeability from a section that was not found, is
        ''' swallowed and the rest of the leg is skipped.
        ''' </summary>
        Public Shared Sub CalculateSettlementConsolidationOnPointDueToTunnelItemLine(ByRef t1 As ItemLinePoint, ByRef t2 As ItemLinePoint, ByRef MyN As Integer, ByRef st1C As ItemStageProperties, ByRef st2C As ItemStageProperties, ByRef P3 As Project3D_Deep, ByRef PL As List(Of SettlementPoint), ByRef VlossP1 As Double, ByRef VlossP2 As Double, ByRef tmLine As ItemLineSegment, ByRef MyB1 As Boring, ByRef MyB2 As Boring)
            Dim OffsetLeftFactor As Double = 15.0#
            Dim OffsetRightFactor As Double = 15.0#
            Try
                Dim TS1 As TunnelSection = TunnelSection.ReturnBasedOnTag(t1.SECTION_TAG, P3.TunnelSections)
                Dim TS2 As TunnelSection = TunnelSection.ReturnBasedOnTag(t2.SECTION_TAG, P3.TunnelSections)
                If TS1 Is Nothing Then
                    TS1 = TunnelSection.ReturnBasedOnTag(tmLine.SECTION_TAG, P3.TunnelSections)
                End If
                If TS2 Is Nothing Then
                    TS2 = TunnelSection.ReturnBasedOnTag(tmLine.SECTION_TAG, P3.TunnelSections)
                End If
                ' TS1.Permeability is passed to ReturnPermeability alongside the point's stage
                ' properties.
                Dim kTunnelPerm1 As Double = ItemStageProperties.ReturnPermeability(t1.StageProperties, MyN, TS1.Permeability)
                Dim kTunnelPerm2 As Double = ItemStageProperties.ReturnPermeability(t2.StageProperties, MyN, TS2.Permeability)

                ' Times come from the consolidation stage properties found by the caller.
                Dim TimeC1 As Double = st1C.TotalConsolidationTime
                Dim TimeC2 As Double = st2C.TotalConsolidationTime
                Dim tempUserCode As New General_SoilCode
                Reset_SoilCode(tempUserCode)
                CalculateSettlementConsolidationOnPointDueToTunnelItemLineBase(t1, t2, MyB1, MyB2, PL, P3, OffsetLeftFactor, OffsetRightFactor, VlossP1, VlossP2, MyN, _
                                                                               kTunnelPerm1, kTunnelPerm2, TimeC1, TimeC2, tempUserCode)
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Same band construction and interpolation as the volume-loss leg, but each end profile is
        ''' filled by SetClayConsolidationSettlementTunnelItem. An end that fails its clay or water
        ''' checks leaves its profile without consolidation values, so the blend tapers toward that
        ''' end.
        ''' </summary>
        Public Shared Sub CalculateSettlementConsolidationOnPointDueToTunnelItemLineBase(ByRef t1 As ItemLinePoint, ByRef t2 As ItemLinePoint, ByRef MyB1 As Boring, ByRef MyB2 As Boring, ByRef PL As List(Of SettlementPoint), ByRef P3 As Project3D_Deep, ByRef OffsetLeftFactor As Double, ByRef OffsetRightFactor As Double, ByRef VlossP1 As Double, ByRef VlossP2 As Double, ByRef MyN As Integer, ByRef kTunnelPerm1 As Double, ByRef kTunnelPerm2 As Double, ByRef TimeC1 As Double, ByRef TimeC2 As Double, ByRef tempUserCode As General_SoilCode)
            Dim N1, N2 As New sNodeCl
            N1 = t1.N1.clone
            N2 = t2.N1.clone
            Dim BL As Double = Math.Sqrt((N2.x - N1.x) ^ 2 + (N2.y - N1.y) ^ 2)
            If BL = 0.0# Then Exit Sub

            ' Uses 60 and 5, or 20 and 1.5, as in the volume-loss leg; with factors of 15 the band
            ' reaches 15 times the cover on each side.
            Dim MinOffset As Double = 60.0#
            Dim DX As Double = 5.0#
            If P3.GeneralInfo.UnitSystem > 1 Then
                MinOffset = 20.0#
                DX = 1.5#
            End If

            Dim thetaMIN As Double = FindAnglefromX(N1, N2)

            Dim OffsetLeft1 As Double = -OffsetLeftFactor * (MyB1.MyLayers(1).EL - N1.z)
            Dim OffsetRight1 As Double = OffsetRightFactor * (MyB1.MyLayers(1).EL - N1.z)
            OffsetLeft1 = Math.Min(OffsetLeft1, -MinOffset)
            OffsetRight1 = Math.Max(OffsetRight1, MinOffset)

            Dim OffsetLeft2 As Double = -OffsetLeftFactor * (MyB2.MyLayers(1).EL - N2.z)
            Dim OffsetRight2 As Double = OffsetRightFactor * (MyB2.MyLayers(1).EL - N2.z)
            OffsetLeft2 = Math.Min(OffsetLeft2, -MinOffset)
            OffsetRight2 = Math.Max(OffsetRight2, MinOffset)

            Dim SurfaceArea As New List(Of NODE)
            Dim EL1 As Double = MyB1.MyLayers(1).EL
            Dim EL2 As Double = MyB2.MyLayers(1).EL
            Dim DL0 As Double = 0.1

            Dim N2X As New NODE
            N2X.X = N2.x
            N2X.Y = N2.y
            SurfaceArea.Add(New NODE() With {.X = N1.x + t1.DIR.x * OffsetLeft1, .Y = N1.y + t1.DIR.y * OffsetLeft1, .Z = EL1})
            SurfaceArea.Add(New NODE() With {.X = N1.x + t1.DIR.x * OffsetRight1, .Y = N1.y + t1.DIR.y * OffsetRight1, .Z = EL1})

            SurfaceArea.Add(New NODE() With {.X = N2X.X + t2.DIR.x * OffsetRight2, .Y = N2X.Y + t2.DIR.y * OffsetRight2, .Z = EL2})
            SurfaceArea.Add(New NODE() With {.X = N2X.X + t2.DIR.x * OffsetLeft2, .Y = N2X.Y + t2.DIR.y * OffsetLeft2, .Z = EL2})

            'start the hunt for the points.
            Dim LstID As New List(Of SettlementPoint)
            Dim LstITargetPL As New List(Of Integer)
            Dim iStart As Integer = -1
            For Each SetPt In PL
                iStart += 1
                If PointInPolygon(SurfaceArea, SetPt.x, SetPt.y) Then
                    LstID.Add(SetPt)
                    LstITargetPL.Add(iStart)
                End If
            Next
            If LstID.Count = 0 Then Exit Sub

            ' Each end's cut section gives the tunnel size and the crown and invert elevations.
            Dim CUT1 As PerimeterLine3D = t1.ReturnOuterCutSectionClone()
            Dim CUT2 As PerimeterLine3D = t2.ReturnOuterCutSectionClone()
            Dim maxB As Integer = 24
            '3) create points on surface 1 (left) 
            Dim PTsur1 As New List(Of SettlementPoint)
            Dim PTsur2 As New List(Of SettlementPoint)
            PTsur1 = SettlementPoint.GenerateSettlementPointsAlongLinePlan(SurfaceArea(0), SurfaceArea(1), DX)
            PTsur2 = SettlementPoint.GenerateSettlementPointsAlongLinePlan(SurfaceArea(3), SurfaceArea(2), DX)

            ' Design section 0 supplies the water level, stress and density data for both ends.
            SetClayConsolidationSettlementTunnelItem(PTsur1, CUT1, t1, MyN, P3.DesignSections(0), P3.Soils, VlossP1, kTunnelPerm1, TimeC1, P3, tempUserCode, MyB1, N1, thetaMIN)
            SetClayConsolidationSettlementTunnelItem(PTsur2, CUT2, t2, MyN, P3.DesignSections(0), P3.Soils, VlossP2, kTunnelPerm2, TimeC2, P3, tempUserCode, MyB2, N2, thetaMIN)

            'create DXPL for each surface
            Dim Theta1 As Double = FindAnglefromX(SurfaceArea(0), SurfaceArea(1))
            Dim Theta2 As Double = FindAnglefromX(SurfaceArea(3), SurfaceArea(2))

            Dim M1, M2 As Double
            Dim m1_INF As Double
            Dim m2_INF As Double

            If Math.Cos(Theta1) <> 0.0# Then
                M1 = Math.Tan(Theta1)
            Else
                m1_INF = -1.0#
            End If
            If Math.Cos(Theta2) <> 0.0# Then
                M2 = Math.Tan(Theta2)
            Else
                m2_INF = -1.0#
            End If
            Dim Cs1 As Double = Math.Cos(Theta1)
            Dim Ss1 As Double = Math.Sin(Theta1)
            Dim Cs2 As Double = Math.Cos(Theta2)
            Dim Ss2 As Double = Math.Sin(Theta2)

            '2) create intersection point
            Dim pINT As NODE
            '3) add weigthed value of
            'if m1 is not infinity and m2 is not infinity
            Dim INTR As Boolean = LinesInfiniteIntersect(SurfaceArea(0).X, SurfaceArea(0).Y, M1, m1_INF, SurfaceArea(3).X, SurfaceArea(3).Y, M2, m2_INF, pINT.X, pINT.Y)

            'create DXPL for each surface
            Dim DXPL1(), DDXPL1_DY(), DDXPL1_DDY() As Double
            Dim DXPL2(), DDX2PL2_DY(), DDY2PL2_DDY() As Double
            SettlementPoint.GenerateRatioPointsFromStartLinearPlan(PTsur1, DXPL1, DDXPL1_DY, DDXPL1_DDY)
            SettlementPoint.GenerateRatioPointsFromStartLinearPlan(PTsur2, DXPL2, DDX2PL2_DY, DDY2PL2_DDY)


            'finish filling in points
            If INTR Then
                'establish angle
                Dim Theta11 As Double = FindAnglefromX(pINT, SurfaceArea(0))
                Dim Theta22 As Double = FindAnglefromX(pINT, SurfaceArea(3))
                Dim deltaTHETA As Double = Theta22 - Theta11
                ' Equal angles would make the angular share divide by zero, so nothing is added
                ' then.
                If Theta11 <> Theta22 Then
                    'check all the points
                    For Each iT As Integer In LstITargetPL
                        Dim pT As NODE
                        pT = New NODE
                        pT.X = PL(iT).x
                        pT.Y = PL(iT).y
                        Dim VertexL As Double
                        Dim VertexDIR As Double
                        VertexL = Node_Distance(pINT, pT)
                        VertexDIR = FindAnglefromX(pINT, pT)
                        Dim R1, R2 As NODE
                        VectorLineSegmentIntersect(pT, VertexDIR, SurfaceArea(0), SurfaceArea(3), R1, False)
                        VectorLineSegmentIntersect(pT, VertexDIR, SurfaceArea(1), SurfaceArea(2), R2, False)
                        Dim LenLine As Double = Node_DistancePlan(R2, R1)
                        If LenLine > 0.0# Then
                            Dim Rx As Double = Node_DistancePlan(R1, pT)
                            Dim RAT As Double = Rx / LenLine
                            'find vloss for the current point on the vertex line
                            Dim DistIndx As Integer
                            Dim Vloss1, Vloss2 As Double
                            DistIndx = 0
                            Find_VALatX(DXPL1, DDXPL1_DY, RAT, Vloss1, DistIndx)
                            DistIndx = 0
                            Find_VALatX(DXPL2, DDX2PL2_DY, RAT, Vloss2, DistIndx)
                            PL(iT).DV += (Vloss1 + (Vloss2 - Vloss1) * Math.Abs((VertexDIR - Theta11) / deltaTHETA))


                            DistIndx = 0
                            Dim DX1, DX2, DDX As Double
                            Find_VALatX(DXPL1, DDXPL1_DDY, RAT, DX1, DistIndx)
                            DistIndx = 0
                            Find_VALatX(DXPL2, DDY2PL2_DDY, RAT, DX2, DistIndx)
                            DDX = DX1 + (DX2 - DX1) * Math.Abs((VertexDIR - Theta11) / deltaTHETA)
                            PL(iT).DX += DDX * (Cs1 + RAT * (Cs2 - Cs1))
                            PL(iT).DY += DDX * (Ss1 + RAT * (Ss2 - Ss1))
                        End If

                    Next
                End If
            Else
                ' V_DIST is declared once outside the loop, but it is set for every projected
                ' point before use.
                Dim V_DIST As Double
                For Each iT As Integer In LstITargetPL
                    Dim pT As NODE
                    pT = New NODE
                    Dim proj_point As Boolean = FindProjectionPointToLine(N1.y, N1.x, thetaMIN, PL(iT).x, PL(iT).y, pT.X, pT.Y)
                    If proj_point Then
                        V_DIST = Math.Sqrt((pT.X - N1.x) ^ 2 + (pT.Y - N1.y) ^ 2)
                        Dim projTheta As Double = FindAnglefromX(pT.X, pT.Y, PL(iT).x, PL(iT).y)
                        Dim R1, R2 As NODE
                        VectorLineSegmentIntersect(pT, projTheta, SurfaceArea(0), SurfaceArea(3), R1, False)
                        VectorLineSegmentIntersect(pT, projTheta, SurfaceArea(1), SurfaceArea(2), R2, False)
                        Dim LenLine As Double = Node_DistancePlan(R2, R1)
                        Dim Ppoint As NODE
                        Ppoint = New NODE
                        Ppoint.X = PL(iT).x
                        Ppoint.Y = PL(iT).y
                        If LenLine > 0.0# Then
                            Dim Rx As Double = Node_DistancePlan(R1, Ppoint)
                            Dim RAT As Double = Rx / LenLine
                            'find vloss for the current point on the vertex line
                            Dim DistIndx As Integer
                            Dim Vloss1, Vloss2 As Double
                            DistIndx = 0
                            Find_VALatX(DXPL1, DDXPL1_DY, RAT, Vloss1, DistIndx)
                            DistIndx = 0
                            Find_VALatX(DXPL2, DDX2PL2_DY, RAT, Vloss2, DistIndx)
                            PL(iT).DV += (Vloss1 + (Vloss2 - Vloss1) * V_DIST / BL)


                            DistIndx = 0
                            Dim DX1, DX2, DDX As Double
                            Find_VALatX(DXPL1, DDXPL1_DDY, RAT, DX1, DistIndx)
                            DistIndx = 0
                            Find_VALatX(DXPL2, DDY2PL2_DDY, RAT, DX2, DistIndx)
                            DDX = DX1 + (DX2 - DX1) * V_DIST / BL
                            PL(iT).DX += DDX * (Cs1)
                            PL(iT).DY += DDX * (Ss1)
                        End If
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Consolidation profile for one 3D line of points PT at one alignment end. Crown and
        ''' invert come from the cut's Z range, cover and surface from the boring's first layer, and
        ''' the water level from design section DS at the node's X. The magnitude follows the same
        ''' sequence as SetClayConsolidationSettlement2DBase. The curve is evaluated at each point's
        ''' plan distance from the line at LineAngleRad through Nref; DV accumulates and DX is
        ''' signed by side.
        ''' </summary>
        Public Shared Sub SetClayConsolidationSettlementTunnelItem(ByRef PT As List(Of SettlementPoint), ByRef CUT As PerimeterLine3D, ByRef T As ItemLinePoint, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MySoils() As Soil, ByRef VlossPercent As Double, ByRef kTunnelPerm As Double, ByRef TimeC As Double, ByRef P3 As Project3D_Deep, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef Nref As sNodeCl, ByRef LineAngleRad As Double)
            Dim Asett As Double = 0.0#
            Dim Perimeter As Double = 10.0#
            Dim Vloss As Double
            Dim PTsurf As New List(Of NODE)
            Dim N1 As New sNodeCl
            N1 = T.N1.clone
            '1) calculate total area
            If CUT Is Nothing Then Exit Sub
            Asett = CUT.ReturnElevationArea
            If Asett = 0.0# Then Exit Sub

            ' Both start at the first vertex and are widened over all vertices.
            Dim EL_TOP_TUN As Double = CUT.PT(0).Z
            Dim EL_BOT_TUN As Double = CUT.PT(0).Z
            For n As Integer = 0 To CUT.PT.Count - 1
                EL_TOP_TUN = Math.Max(EL_TOP_TUN, CUT.PT(n).Z)
                EL_BOT_TUN = Math.Min(EL_BOT_TUN, CUT.PT(n).Z)
            Next
            Perimeter = CUT.ReturnPerimeterLength(True)
            Dim WLindx As Integer
            Dim EL_WL As Double = Water_EL(MyN, N1.x, DS, WLindx)
            ' Water below the crown means nothing is added.
            If EL_WL < EL_TOP_TUN Then Exit Sub
            '1) get top layer EL.
            Dim ELIndx As Integer = MyB.LayerIndexAtEL(EL_TOP_TUN)
            'get general soil condition (over three points, ground surface, tunnel crown, tunnel invert.
            Dim ELINDX0, ELINDX1, ELINDX2 As Integer

            ELINDX0 = MyB.LayerIndexAtEL(0.5 * (EL_TOP_TUN + EL_BOT_TUN))
            ELINDX1 = MyB.LayerIndexAtEL(EL_BOT_TUN)

            Dim iSOIL As Integer = MyB.MyLayers(ELIndx).LayerIndx
            Dim iSOIL0 As Integer = MyB.MyLayers(ELINDX0).LayerIndx
            Dim iSOIL1 As Integer = MyB.MyLayers(ELINDX1).LayerIndx
            If MySoils(iSOIL0).SoilType <> SoilType.CLAY Then Exit Sub
            If MySoils(iSOIL1).SoilType <> SoilType.CLAY Then Exit Sub
            If MySoils(iSOIL).SoilType <> SoilType.CLAY Then Exit Sub

            'loop upword from ELINDEX0
            Dim Nlay As Integer = ELIndx
            Dim clDEPTH1 As Double = Math.Min(EL_WL, MyB.MyLayers(ELIndx).EL) - EL_TOP_TUN
            For iL As Integer = ELIndx To 1 Step -1
                If MySoils(MyB.MyLayers(iL).LayerIndx).SoilType <> SoilType.CLAY Then Exit For
                'it's a clay layer
                Nlay = iL
                clDEPTH1 = Math.Max(clDEPTH1, Math.Min(EL_WL, MyB.MyLayers(iL).EL) - EL_TOP_TUN)
            Next

            'Kx,Kz. coefficient of lateral earth pressure and coefficient of poisson porosity??
            'Porosity = VoidVolume/TotalVolume= e/(1+e) 'Ys,e,w,G,Yw
            '3) subdivide the area in increments
            Vloss = Asett * VlossPercent / 100.0#
            'calculate settlement with empirical formula.
            ' taken from article "ANALYSIS OF MOVEMENTS INDUCED BY TUNNELLING IN SOFT GROUND" (2003)
            Dim VssP As Double = VlossPercent / 100.0#
            Dim DXST As Double = Asett * 4 / Perimeter
            'this is meant to be a weighted average of the  Permiability of all the ground 
            Dim K1, K2, K3 As Double
            K1 = Math.Sqrt(MySoils(iSOIL).Kx * MySoils(iSOIL).Kz)
            K2 = Math.Sqrt(MySoils(iSOIL0).Kx * MySoils(iSOIL0).Kz)
            K3 = Math.Sqrt(MySoils(iSOIL1).Kx * MySoils(iSOIL1).Kz)
            Dim KP As Double = (K1 + K2 + K3) / 3
            '
            Dim OCR As Double = (MySoils(iSOIL).GetEatSVE(MyB.OCR(ELIndx), _
                                DS.SVE_DS(0, N1.x, EL_TOP_TUN, MyB, True, MySoils, DS, True, tempUserCode, True, P3.Slabs, P3)) _
                                + MySoils(iSOIL0).GetEatSVE(MyB.OCR(ELINDX0), _
                                                  DS.SVE_DS(0, N1.x, 0.5 * (EL_TOP_TUN + EL_BOT_TUN), MyB, True, MySoils, DS, True, tempUserCode, True, P3.Slabs, P3)) _
                                + MySoils(iSOIL1).GetEatSVE(MyB.OCR(ELINDX1), _
                                                  DS.SVE_DS(0, N1.x, EL_BOT_TUN, MyB, True, MySoils, DS, True, tempUserCode, True, P3.Slabs, P3))) / 3.0#
            ' secondary compression
            Dim CR As Double = 0.2 'compression ratio?? = st/sv

            'empirical consolidation coefficient (from equation)
            Dim Cs As TunnelSection = TunnelSection.ReturnBasedOnTag(T.SECTION_TAG, P3.TunnelSections)
            'reminder: consolidation coefficient is proportional to permeability 'But it must be divided by the bulk density and the coefficient of compressibility

            Dim bulkDensity = DS.Water(0).g * DS.ProjectInfo.ConvG ' = air density if not submerged, but buoyant if submerged
            Dim CV = kTunnelPerm / (bulkDensity * CR)

            'opposite procedure with a realistic setlement (unknown settlement and information about time taken to reach that point) 
            'Step 1: Calculate the time TSS:
            Dim TSS As Double = DXST * CV * bulkDensity / (2 * KP) * Math.Log(2 * clDEPTH1 / DXST + 1)
            'Step 2: Calculate correction factor m: 
            Dim m As Double '=1/(1+(1.4/TSS)) 
            m = 1 / (1 + (1.4 / TSS))

            ' Cover here is measured from the boring's first-layer EL, not from a section surface.
            Dim LP As Double = MyB.MyLayers(1).EL - EL_TOP_TUN

            '2D compensation variation for tunnel R(theta)
            Dim SMR_MIN As Double = 4.4 * VssP
            Dim SMR_MAX As Double = -0.25 - 0.046 * LP / DXST

            Dim SMCB_MIN As Double = 1.8 * VssP
            Dim SMCB_MAX As Double = 0.12 - 0.025 * LP / DXST

            Dim SMRT As Double = SMR_MIN + m * (SMR_MAX - SMR_MIN)
            Dim SMCTB As Double = SMCB_MIN + m * (SMCB_MAX - SMCB_MIN)
            Dim ZLT As Double = EL_WL - 0.5 * (EL_TOP_TUN + EL_BOT_TUN)
            Dim RS As Double = 5.0# * DXST * ZLT * bulkDensity * SMRT / OCR * DS.ProjectInfo.ConvLD 'settlement
            Dim RST As Double = 5.0# * DXST * ZLT * bulkDensity * SMCTB / OCR * DS.ProjectInfo.ConvLD 'settlement

            Dim TC As Double = OCR * KP * (TimeC * 24 * 3600.0#) / (clDEPTH1 ^ 2 * bulkDensity)

            Dim NT As Double = 1.0# / 2.0#
            Dim NRT As Double
            Dim W As Double
            If RS < 0.0# Then
                NRT = 1.0# / 2.0#
                W = 0.8
            Else
                NRT = 0.12 + 0.055 * LP / DXST
                W = 1.0#
            End If

            'normalized settlement
            Dim RSN As Double = 1.0# - 2.0# / 3.0# * Math.Exp(Math.Log(1.5#) - 3 * NRT * TC ^ W)
            Dim RSvert As Double = RSN * RS
            RSvert = Math.Abs(RSvert)
            Dim RSHor As Double = RSN * RST

            '2D compensation variation for tunnel R(theta)
            Dim SMC_MGR As Double = -0.004
            If TSS >= 0.1 Then SMC_MGR = 0.1

            Dim SMC_R As Double = Math.E ^ SMC_MGR * (2 * SMC_MGR - 1) / (2 * SMC_MGR + 1) + 1
            Dim SMV_R As Double = 0.8 - 0.6 * VssP
            Dim UZ_top As Double = MyB.MyLayers(1).EL  ' = tunnelling height.
            Dim UJ As Double = UZ_top - 0.5 * (EL_TOP_TUN + EL_BOT_TUN)
            Dim bJ As Double = 0.7 * UJ
            If TSS >= 0.1 Then bJ = UJ
            Dim P3D As NODE
            Dim dist As Double
            Dim VT As Double
            Dim DX As Double
            Dim tempW As Double
            P3D = New NODE
            P3D.X = Nref.x
            P3D.Y = Nref.y
            For i As Integer = 0 To PT.Count - 1
                ' dist is never negative, so tempW has the sign of RSHor, and the side test below
                ' sets the direction.
                Dim Distance = PointDistanceToLine(Nref.x, Nref.y, LineAngleRad, PT(i).x, PT(i).y)

                dist = Distance
                VT = SMC_R * RSvert / (SMC_R - 1 + Math.Exp(SMC_MGR * (dist / (SMV_R * UJ)) ^ 2))
                PT(i).DV += VT
                tempW = 3 * bJ ^ 2 * RSHor * dist / (Math.Abs(dist) ^ 3 + 2 * bJ ^ 3)
                DX = tempW
                ' Points left of the line through Nref move by +|DX| and others by −|DX|, whatever
                ' the sign of RSHor.
                If PointIsLeft(P3D, LineAngleRad, New NODE With {.X = PT(i).x, .Y = PT(i).y}) Then
                    PT(i).DX += Math.Abs(DX)
                Else
                    PT(i).DX += -Math.Abs(DX)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Lowers the water level at the 2D surface points for each active tunnel treated as
        ''' permeable, then adds drawdown settlement at every point if any tunnel qualified. Each
        ''' tunnel's lowering follows a radial profile that runs from the tunnel mid-height at the
        ''' equivalent radius to the water level at the tunnel's X at radius Ro, scaled by the
        ''' tunnel's drawdown fraction. Levels only fall, so overlapping tunnels keep the lowest.
        ''' ELwaterDown receives the final level per point only when settlement is computed.
        ''' </summary>
        Public Shared Sub SetDrawDownSettlement2DBase(ByRef PT As List(Of NODE), ByRef TL As Generic.List(Of TunnelInstance), ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MySoils() As Soil, ByRef Ro As Double, ByRef MyB As Boring, ByRef P3 As Project3D_Deep, ByRef ELwaterDown As List(Of Double), Optional nFlow As Integer = 1)
            ' ELWW starts as the stage-MyN water level at each point and is lowered below. ELW0
            ' holds the stage-0 level, used as the initial state.
            Dim ELWW(PT.Count - 1) As Double
            Dim ELW0(PT.Count - 1) As Double

            ' Cleared first, so it only ever holds this call's levels.
            ELwaterDown.Clear()
            Dim WLindx As Integer
            For n As Integer = 0 To PT.Count - 1
                ELWW(n) = Water_EL(MyN, PT(n).X, DS, WLindx) 'the PT.ELW is at a reference stage, if it's not, some soil deposits might generate not allow for the 
                ELW0(n) = Water_EL(0, PT(n).X, DS, WLindx) 'the piezometric level should be at the different stages
            Next


            ' botEL starts at the project bottom and is shared by all tunnels, and the settlement
            ' pass uses the value left after the last qualifying tunnel.
            Dim botEL As Double = DS.ProjectInfo.Bottom
            Dim AfectDraw As Boolean = False
            Dim WLindxT As Integer
            For Each TI As TunnelInstance In TL
                If TI.IsActive(MyN) Then
                    If TI.TreatAsPermeable(MyN) Then

                        ' Converts the percent to a fraction, which is then clamped to 0..1.
                        Dim Ptf As Double = TI.TreatAsPermeableDrawDownPercent(MyN) / 100
                        '2) assign settlement if applicable (it contains tunnel)
                        Ptf = Math.Min(Math.Max(0.0#, Ptf), 1.0#)
                        Dim Ao As Double = 0.0#
                        Dim ae As Double = 10.0#

                        Dim tmpPTC As New List(Of NODE)
                        'approximate elongated section with a circular section

                        Dim CUT As PerimeterLine = GetTunnelOuterPerimeter(TI, MyN)
                        If CUT Is Nothing Then Continue For

                        Dim EL_TOP_TUN As Double = CUT.GetMaxY
                        Dim EL_BOT_TUN As Double = CUT.GetMinY

                        Dim EL_WL As Double = Water_EL(MyN, TI.x, DS, WLindxT)
                        ' Water at or below the invert means this tunnel lowers nothing.
                        If EL_WL <= EL_BOT_TUN Then Continue For

                        Dim ELIndx As Integer = MyB.LayerIndexAtEL(EL_TOP_TUN)
                        'get general soil condition (over three points, ground surface, tunnel crown, tunnel invert.
                        Dim ELINDX0, ELINDX1, ELINDX2 As Integer

                        ELINDX0 = MyB.LayerIndexAtEL(0.5 * (EL_TOP_TUN + EL_BOT_TUN))
                        ELINDX1 = MyB.LayerIndexAtEL(EL_BOT_TUN)

                        Dim iSOIL As Integer = MyB.MyLayers(ELIndx).LayerIndx
                        Dim iSOIL0 As Integer = MyB.MyLayers(ELINDX0).LayerIndx
                        Dim iSOIL1 As Integer = MyB.MyLayers(ELINDX1).LayerIndx
                        ' At least one of the crown, mid-height or invert soils must be non-clay;
                        ' the all-clay case is the one the consolidation path accepts.
                        Dim AfectWIthDraw As Boolean = False
                        If MySoils(iSOIL0).SoilType <> SoilType.CLAY Then AfectWIthDraw = True
                        If MySoils(iSOIL1).SoilType <> SoilType.CLAY Then AfectWIthDraw = True
                        If MySoils(iSOIL).SoilType <> SoilType.CLAY Then AfectWIthDraw = True
                        If Not AfectWIthDraw Then Continue For


                        Ao = CUT.CalculateArea

                        'don't try this unless nessesary
                        Dim tmT As Double = Region_Perimeter(CUT.pt, True)
                        ' Equivalent diameter, 4·area/perimeter, halved below to give R0.
                        Dim DZS1 As Double = Ao * 4 / tmT

                        'find a point of expected interaction
                        botEL = Math.Min(botEL, EL_BOT_TUN - DZS1)
                        'cycle through possible foundation levels.
                        For iL As Integer = MyB.MyLayers.Count - 1 To ELINDX1 Step -1
                            ' Scans from the deepest layer up to the invert layer; botEL is raised
                            ' to the highest EL among those clay layers when it lies above the
                            ' current value.
                            If MySoils(MyB.MyLayers(iL).LayerIndx).SoilType = SoilType.CLAY Then
                                botEL = Math.Max(botEL, MyB.MyLayers(iL).EL)
                            End If
                        Next

                        ' R0 is the equivalent radius, H the water height above botEL and H0 the
                        ' tunnel mid-height above it.
                        Dim R0 As Double = DZS1 / 2.0#
                        Dim H As Double = EL_WL - botEL
                        Dim H0 As Double = 0.5 * (EL_TOP_TUN + EL_BOT_TUN) - botEL

                        AfectDraw = True

                        For n As Integer = 0 To PT.Count - 1
                            'check if distance is less then tunnel
                            Dim Rdist As Double = Math.Max(Math.Abs(PT(n).X - TI.x), R0)
                            ' With nFlow 1 the factor 2·nFlow/(nFlow+1) is 1, giving sqrt(H0² +
                            ' (H² − H0²)·ln(r/R0)/ln(Ro/R0)) + botEL: the mid-height at r = R0 and
                            ' the tunnel's water level at r = Ro. Example: H 20, H0 10, R0 3, Ro
                            ' 300 and r 30 give a log ratio of 0.5 and sqrt(250) ≈ 15.8 above
                            ' botEL. Distances below R0 use R0.
                            Dim tmpELWW As Double = Math.Sqrt(H0 ^ 2 + (H ^ 2 - H0 ^ 2) * Math.Log(2 * nFlow / (nFlow + 1) * Rdist / R0) / Math.Log(2 * nFlow / (nFlow + 1) * Ro / R0)) + botEL
                            ' Removes only the fraction Ptf of the gap between the current level
                            ' and the profile; Ptf 0.5 halves it. Where the profile lies above the
                            ' point's level, the gap is negative and the Min below keeps the
                            ' current level.
                            Dim tmpDrawDown As Double = (ELWW(n) - tmpELWW) * Ptf
                            Dim tmpELW As Double = ELWW(n) - tmpDrawDown
                            ' Levels never rise, so with several tunnels each point keeps its
                            ' lowest result.
                            ELWW(n) = Math.Min(tmpELW, ELWW(n))
                        Next
                    End If
                End If
            Next

            ' Runs only when some tunnel passed every check; otherwise ELwaterDown stays empty.
            If AfectDraw Then
                'assign settlement due to drawn down water. 
                'Note: it has already taken into account the mobility of the water 
                'and it's assumed not all of it is depleted...
                Dim bottom_comp As Double = 1.0#
                ' Slice thickness for DrawDownSettlement: 1, or 0.5 when UnitSystem is above 1.
                If DS.ProjectInfo.UnitSystem > 1 Then
                    bottom_comp = 0.5
                End If

                ' Outside custom line mode, one boring serves every point. In custom line mode,
                ' each point gets the boring BoringAtX gives at its X.
                If Not DS.UseCustomLineMode Then
                    'eventually this code should be integrated to be shared between this and 3D settlement per points
                    For ni As Integer = 0 To PT.Count - 1
                        ELwaterDown.Add(ELWW(ni))
                        ' Settlement from lowering the stage-0 level to the lowered level, summed
                        ' down to botEL.
                        Dim SVE As Double = DrawDownSettlement(MyB, DS.Water(0).g, PT(ni).Z, ELW0(ni), ELWW(ni), MySoils, botEL, DS.ProjectInfo, bottom_comp)
                        MoveNode(PT(ni), 0.0#, SVE)
                    Next
                Else
                    'eventually this code should be integrated to be shared between this and 3D settlement per points
                    For ni As Integer = 0 To PT.Count - 1
                        ELwaterDown.Add(ELWW(ni))
                        Dim B1 As Boring = DS.BoringAtX(PT(ni).X, MyN, MySoils, P3.Borings, P3)
                        Dim SVE As Double = DrawDownSettlement(B1, DS.Water(0).g, PT(ni).Z, ELW0(ni), ELWW(ni), MySoils, botEL, DS.ProjectInfo, bottom_comp)
                        MoveNode(PT(ni), 0.0#, SVE)
                    Next
                End If

            End If
        End Sub
        ''' <summary>
        ''' Integrates the settlement from lowering the water from ELW1 to ELW2, over slices of
        ''' thickness DZ from DZ/2 below ELsur down to bottomEL. At each slice centre the effective
        ''' stress is computed with each water level, and the stiffness comes from GetEatSVE with
        ''' the layer's OCR. SettlementDueToStressIncrease then turns the stress change into the
        ''' slice's settlement.
        ''' </summary>
        Public Shared Function DrawDownSettlement(ByRef MyB As Boring, ByRef gw As Double, ByRef ELsur As Double, ByRef ELW1 As Double, ByRef ELW2 As Double, ByRef MySoils() As Soil, ByRef bottomEL As Double, ByRef MyI As ProjectInformation, ByRef DZ As Double) As Double
            Dim SVE1, SVE2, SPc1, SPc2, SV, spT As Double
            Dim ELBOT As Double = ELsur - DZ / 2.0#
            Dim DDZ As Double = DZ
            Dim layerIndx As Integer
            Dim bIndx As Integer
            Dim EVC, EURC As Double
            DrawDownSettlement = 0.0#
            ' The step is −DZ, so DZ must be positive; a bottomEL above ELBOT gives no slices and
            ' a result of 0.
            For EL As Double = ELBOT To bottomEL Step -DZ
                DDZ = DZ
                ' The last slice is trimmed to end at bottomEL. Example: ELsur 100, DZ 1 and
                ' bottomEL 97.2 give slices at 99.5, 98.5 and 97.5, the last with thickness 0.5 +
                ' 97.5 − 97.2 = 0.8.
                If EL - DZ * 0.5 < bottomEL Then
                    DDZ = DZ * 0.5 + EL - bottomEL
                End If
                'calculate initial stress
                SPc1 = Math.Max(ELW1 - EL, 0.0#) * gw * MyI.ConvG
                'calculate current stress w/o drawdown.

                SVE1 = SVE_BASE_BORING(EL, ELsur, SPc1, MyB, True, MySoils, MyI, gw)
                ' The layer index is clamped to at least 1 before layer data is read.
                bIndx = MyB.LayerIndexAtEL(EL)
                bIndx = Math.Max(1, bIndx)
                layerIndx = MyB.MyLayers(bIndx).LayerIndx
                EVC = MySoils(layerIndx).GetEatSVE(MyB.MyLayers(bIndx).OCR, SVE1)
                ' Unloading stiffness is EVC times the soil's rEur.
                EURC = EVC * MySoils(layerIndx).rEur
                ' spT is SVE1 times the layer OCR, the threshold between the two branches of
                ' SettlementDueToStressIncrease.
                spT = SVE1 * MyB.MyLayers(bIndx).OCR
                'calculate water saturated stress due to drawdown
                SPc2 = Math.Max(ELW2 - EL, 0.0#) * gw * MyI.ConvG
                'calculate current stress '
                SVE2 = SVE_BASE_BORING(EL, ELsur, SPc2, MyB, True, MySoils, MyI, gw)
                'calculate settlement Due to stress Increase

                SV = SettlementDueToStressIncrease(EVC, EURC, DDZ, SVE1, SVE2, spT, MyI.ConvLD)

                ' Sums the slice settlements.
                DrawDownSettlement += SV
            Next
        End Function

        ''' <summary>
        ''' Strain from a stress change sv1→sv2 with threshold spMax: the part above spMax uses Evc,
        ''' the part below uses Eur. Example: sv1 100, sv2 130, spMax 120, Evc 1000 and Eur 3000
        ''' give 10/1000 + 20/3000 ≈ 0.0167, times DZ and convLD. A decrease gives a negative Eur
        ''' term, but a stress still above spMax keeps a positive Evc term.
        ''' </summary>
        Public Shared Function SettlementDueToStressIncrease(ByRef Evc As Double, ByRef Eur As Double, ByRef DZ As Double, ByRef sv1 As Double, ByRef sv2 As Double, ByRef spMax As Double, ByRef convLD As Double) As Double
            Dim tempStress As Double
            tempStress = Math.Max(sv2 - spMax, 0.0#) / Evc + Math.Min(sv2 - sv1, Math.Max(spMax - sv1, 0.0#)) / Eur
            SettlementDueToStressIncrease = tempStress * DZ * convLD
        End Function
        ''' <summary>
        ''' Drawdown for one alignment leg, with Ro of 900 (300 when UnitSystem is above 1) and
        ''' offset factors of 50; both ends use a copy of design section 0's boring.
        ''' </summary>
        Public Shared Sub CalculateDrawDownDueToTunnelItemLine(ByRef t1 As ItemLinePoint, ByRef t2 As ItemLinePoint, ByRef PL As List(Of SettlementPoint), ByRef P3 As Project3D_Deep, ByRef MyN As Integer, ByRef TSEG As ItemLineSegment)
            Dim Ro As Double = 900.0#
            If P3.GeneralInfo.UnitSystem > 1 Then
                Ro = 300.0#
            End If
            Dim OffsetLeftFactor As Double = 50.0#
            Dim OffsetRightFactor As Double = 50.0#
            Dim tempB1 As Boring = P3.Borings(P3.DesignSections(0).BoringIndex)
            Dim MyB1, MyB2 As Boring
            tempB1.CopyTo(MyB1, False, False)
            tempB1 = P3.Borings(P3.DesignSections(0).BoringIndex)
            tempB1.CopyTo(MyB2, False, False)

            CalculateDrawDownDueToTunnelItemLineBase(t1, t2, MyB1, MyB2, PL, P3, OffsetLeftFactor, OffsetRightFactor, MyN, Ro, TSEG)
        End Sub
        ''' <summary>
        ''' Lowers ELW and sets BottomModel on the points of PL inside the leg's band; no settlement
        ''' is added here. Each end line gets a water-level profile from SetWaterDrawDownTunnelItem.
        ''' Points take the angular or along-line blend of the two, as in the volume-loss leg, and
        ''' keep the lower of their current and blended levels.
        ''' </summary>
        Public Shared Sub CalculateDrawDownDueToTunnelItemLineBase(ByRef t1 As ItemLinePoint, ByRef t2 As ItemLinePoint, ByRef MyB1 As Boring, ByRef MyB2 As Boring, ByRef PL As List(Of SettlementPoint), ByRef P3 As Project3D_Deep, ByRef OffsetLeftFactor As Double, ByRef OffsetRightFactor As Double, ByRef MyN As Integer, ByRef Ro As Double, ByRef TSEG As ItemLineSegment)
            Dim N1, N2 As New sNodeCl
            N1 = t1.N1.clone
            N2 = t2.N1.clone
            Dim BL As Double = Math.Sqrt((N2.x - N1.x) ^ 2 + (N2.y - N1.y) ^ 2)
            If BL = 0.0# Then Exit Sub

            Dim MinOffset As Double = 60.0#
            Dim DX As Double = 5.0#
            If P3.GeneralInfo.UnitSystem > 1 Then
                MinOffset = 20.0#
                DX = 1.5#
            End If

            Dim thetaMIN As Double = FindAnglefromX(N1, N2)

            Dim OffsetLeft1 As Double = -OffsetLeftFactor * (MyB1.MyLayers(1).EL - N1.z)
            Dim OffsetRight1 As Double = OffsetRightFactor * (MyB1.MyLayers(1).EL - N1.z)
            OffsetLeft1 = Math.Min(OffsetLeft1, -MinOffset)
            OffsetRight1 = Math.Max(OffsetRight1, MinOffset)

            Dim OffsetLeft2 As Double = -OffsetLeftFactor * (MyB2.MyLayers(1).EL - N2.z)
            Dim OffsetRight2 As Double = OffsetRightFactor * (MyB2.MyLayers(1).EL - N2.z)
            OffsetLeft2 = Math.Min(OffsetLeft2, -MinOffset)
            OffsetRight2 = Math.Max(OffsetRight2, MinOffset)

            Dim SurfaceArea As New List(Of NODE)
            Dim EL1 As Double = MyB1.MyLayers(1).EL
            Dim EL2 As Double = MyB2.MyLayers(1).EL
            Dim DL0 As Double = 0.1

            Dim N2X As New NODE
            N2X.X = N2.x
            N2X.Y = N2.y
            SurfaceArea.Add(New NODE() With {.X = N1.x + t1.DIR.x * OffsetLeft1, .Y = N1.y + t1.DIR.y * OffsetLeft1, .Z = EL1})
            SurfaceArea.Add(New NODE() With {.X = N1.x + t1.DIR.x * OffsetRight1, .Y = N1.y + t1.DIR.y * OffsetRight1, .Z = EL1})

            SurfaceArea.Add(New NODE() With {.X = N2X.X + t2.DIR.x * OffsetRight2, .Y = N2X.Y + t2.DIR.y * OffsetRight2, .Z = EL2})
            SurfaceArea.Add(New NODE() With {.X = N2X.X + t2.DIR.x * OffsetLeft2, .Y = N2X.Y + t2.DIR.y * OffsetLeft2, .Z = EL2})

            'start the hunt for the points.
            Dim LstID As New List(Of SettlementPoint)
            Dim LstITargetPL As New List(Of Integer)
            Dim iStart As Integer = -1
            For Each SetPt In PL
                iStart += 1
                If PointInPolygon(SurfaceArea, SetPt.x, SetPt.y) Then
                    LstID.Add(SetPt)
                    LstITargetPL.Add(iStart)
                End If
            Next
            If LstID.Count = 0 Then Exit Sub

            Dim CUT1 As PerimeterLine3D = t1.ReturnOuterCutSectionClone()
            Dim CUT2 As PerimeterLine3D = t2.ReturnOuterCutSectionClone()
            Dim maxB As Integer = 24
            '3) create points on surface 1 (left) 
            Dim PTsur1 As New List(Of SettlementPoint)
            Dim PTsur2 As New List(Of SettlementPoint)
            PTsur1 = SettlementPoint.GenerateSettlementPointsAlongLinePlan(SurfaceArea(0), SurfaceArea(1), DX)
            PTsur2 = SettlementPoint.GenerateSettlementPointsAlongLinePlan(SurfaceArea(3), SurfaceArea(2), DX)

            ' The segment's drawdown percent for MyN, or 0, is passed as the third argument when
            ' each end's own value is read.
            Dim drawDownPercent1 = ItemStageProperties.ReturnDrawDownPercentage(TSEG.StageProperties, MyN, 0.0#)
            Dim drawDownPercent1Value As Double = ItemStageProperties.ReturnDrawDownPercentage(t1.StageProperties, MyN, drawDownPercent1)
            Dim drawDownPercent2Value As Double = ItemStageProperties.ReturnDrawDownPercentage(t2.StageProperties, MyN, drawDownPercent1)

            ' When both ends are zero, nothing changes.
            If drawDownPercent1Value = 0.0# And drawDownPercent2Value = 0.0# Then Exit Sub

            ' Profile points start from the same initial levels as PL, so their ELW values are
            ' comparable with the point levels.
            SetInitialWaterLevelsForPTS(PTsur1, 0, MyN, P3)
            SetInitialWaterLevelsForPTS(PTsur2, 0, MyN, P3)

            SetWaterDrawDownTunnelItem(PTsur1, CUT1, t1, MyN, P3.DesignSections(0), P3.Soils, P3, MyB1, N1, thetaMIN, Ro, drawDownPercent1Value)
            SetWaterDrawDownTunnelItem(PTsur2, CUT2, t2, MyN, P3.DesignSections(0), P3.Soils, P3, MyB2, N2, thetaMIN, Ro, drawDownPercent2Value)

            ' The BottomModel of the middle profile point stands for each end; with 5 points,
            ' CInt(2.5) rounds to index 2.
            Dim MYB1BOTTOM As Double = PTsur1(CInt(PTsur1.Count / 2)).BottomModel
            Dim MYB2BOTTOM As Double = PTsur2(CInt(PTsur2.Count / 2)).BottomModel
            'create DXPL for each surface
            Dim Theta1 As Double = FindAnglefromX(SurfaceArea(0), SurfaceArea(1))
            Dim Theta2 As Double = FindAnglefromX(SurfaceArea(3), SurfaceArea(2))

            Dim M1, M2 As Double
            Dim m1_INF As Double
            Dim m2_INF As Double

            If Math.Cos(Theta1) <> 0.0# Then
                M1 = Math.Tan(Theta1)
            Else
                m1_INF = -1.0#
            End If
            If Math.Cos(Theta2) <> 0.0# Then
                M2 = Math.Tan(Theta2)
            Else
                m2_INF = -1.0#
            End If

            '2) create intersection point
            Dim pINT As NODE
            '3) add weigthed value of
            'if m1 is not infinity and m2 is not infinity
            Dim INTR As Boolean = LinesInfiniteIntersect(SurfaceArea(0).X, SurfaceArea(0).Y, M1, m1_INF, SurfaceArea(3).X, SurfaceArea(3).Y, M2, m2_INF, pINT.X, pINT.Y)

            'create DXPL for each surface
            Dim DXPL1(), DDXPL1_DY() As Double
            Dim DXPL2(), DDX2PL2_DY() As Double
            ' Tables of RAT against water level for each profile.
            SettlementPoint.GenerateRatioPointsFromStartLinearPlanDrawDown(PTsur1, DXPL1, DDXPL1_DY)
            SettlementPoint.GenerateRatioPointsFromStartLinearPlanDrawDown(PTsur2, DXPL2, DDX2PL2_DY)


            'finish filling in points
            If INTR Then
                'establish angle
                Dim Theta11 As Double = FindAnglefromX(pINT, SurfaceArea(0))
                Dim Theta22 As Double = FindAnglefromX(pINT, SurfaceArea(3))
                Dim deltaTHETA As Double = Theta22 - Theta11
                If Theta11 <> Theta22 Then
                    'check all the points
                    For Each iT As Integer In LstITargetPL
                        Dim pT As NODE
                        pT = New NODE
                        pT.X = PL(iT).x
                        pT.Y = PL(iT).y
                        Dim VertexL As Double
                        Dim VertexDIR As Double
                        VertexL = Node_Distance(pINT, pT)
                        VertexDIR = FindAnglefromX(pINT, pT)
                        Dim R1, R2 As NODE
                        VectorLineSegmentIntersect(pT, VertexDIR, SurfaceArea(0), SurfaceArea(3), R1, False)
                        VectorLineSegmentIntersect(pT, VertexDIR, SurfaceArea(1), SurfaceArea(2), R2, False)
                        Dim LenLine As Double = Node_DistancePlan(R2, R1)
                        If LenLine > 0.0# Then
                            Dim Rx As Double = Node_DistancePlan(R1, pT)
                            Dim RAT As Double = Rx / LenLine
                            'find vloss for the current point on the vertex line
                            Dim DistIndx As Integer

                            Dim Vloss1, Vloss2 As Double


                            DistIndx = 0
                            Find_VALatX(DXPL1, DDXPL1_DY, RAT, Vloss1, DistIndx)
                            DistIndx = 0
                            Find_VALatX(DXPL2, DDX2PL2_DY, RAT, Vloss2, DistIndx)

                            ' ELW only decreases, even across several legs and networks.
                            PL(iT).ELW = Math.Min(PL(iT).ELW, Vloss1 + (Vloss2 - Vloss1) * Math.Abs((VertexDIR - Theta11) / deltaTHETA))
                            ' BottomModel is assigned rather than combined, so the last leg
                            ' covering a point decides it.
                            PL(iT).BottomModel = MYB1BOTTOM + RAT * (MYB2BOTTOM - MYB1BOTTOM)


                        End If

                    Next
                End If
            Else

                For Each iT As Integer In LstITargetPL
                    Dim pT As NODE
                    pT = New NODE
                    Dim V_DIST As Double
                    Dim proj_point As Boolean = FindProjectionPointToLine(N1.y, N1.x, thetaMIN, PL(iT).x, PL(iT).y, pT.X, pT.Y)
                    If proj_point Then
                        V_DIST = Math.Sqrt((pT.X - N1.x) ^ 2 + (pT.Y - N1.y) ^ 2)
                        Dim projTheta As Double = FindAnglefromX(pT.X, pT.Y, PL(iT).x, PL(iT).y)
                        Dim R1, R2 As NODE
                        VectorLineSegmentIntersect(pT, projTheta, SurfaceArea(0), SurfaceArea(3), R1, False)
                        VectorLineSegmentIntersect(pT, projTheta, SurfaceArea(1), SurfaceArea(2), R2, False)
                        Dim LenLine As Double = Node_DistancePlan(R2, R1)
                        Dim Ppoint As NODE
                        Ppoint = New NODE
                        Ppoint.X = PL(iT).x
                        Ppoint.Y = PL(iT).y
                        If LenLine > 0.0# Then
                            Dim Rx As Double = Node_DistancePlan(R1, Ppoint)
                            Dim RAT As Double = Rx / LenLine
                            'find vloss for the current point on the vertex line
                            Dim DistIndx As Integer
                            Dim Vloss1, Vloss2 As Double
                            DistIndx = 0
                            Find_VALatX(DXPL1, DDXPL1_DY, RAT, Vloss1, DistIndx)
                            DistIndx = 0
                            Find_VALatX(DXPL2, DDX2PL2_DY, RAT, Vloss2, DistIndx)
                            PL(iT).ELW = Math.Min(PL(iT).ELW, Vloss1 + (Vloss2 - Vloss1) * V_DIST / BL)
                            PL(iT).BottomModel = MYB1BOTTOM + RAT * (MYB2BOTTOM - MYB1BOTTOM)
                        End If
                    End If
                Next
            End If

        End Sub
        ''' <summary>
        ''' Water levels for one 3D profile PT at an alignment end, using the same checks and radial
        ''' profile as SetDrawDownSettlement2DBase. Distance is taken in plan from the line at
        ''' LineAngleRad through Nref. Each point's ELW is lowered from its ELW0 by DrawDownPercent
        ''' percent of the gap and kept only if lower. Its BottomModel becomes the flow bottom.
        ''' </summary>
        Public Shared Sub SetWaterDrawDownTunnelItem(ByRef PT As List(Of SettlementPoint), ByRef CUT As PerimeterLine3D, ByRef T As ItemLinePoint, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MySoils() As Soil, ByRef P3 As Project3D_Deep, ByRef MyB As Boring, ByRef Nref As sNodeCl, ByRef LineAngleRad As Double, ByRef Ro As Double, ByRef DrawDownPercent As Double, Optional nFlow As Double = 1.0)
            Dim Asett As Double = 0.0#
            Dim Perimeter As Double = 10.0#
            Dim Vloss As Double
            Dim PTsurf As New List(Of NODE)
            Dim N1 As New sNodeCl
            N1 = T.N1.clone
            '1) calculate total area
            If CUT Is Nothing Then Exit Sub
            Asett = CUT.ReturnElevationArea
            If Asett = 0.0# Then Exit Sub
            ' Perimeter is used only for the equivalent diameter.
            Perimeter = CUT.ReturnPerimeterLength(True)

            Dim EL_TOP_TUN As Double = CUT.PT(0).Z
            Dim EL_BOT_TUN As Double = CUT.PT(0).Z
            For n As Integer = 0 To CUT.PT.Count - 1
                EL_TOP_TUN = Math.Max(EL_TOP_TUN, CUT.PT(n).Z)
                EL_BOT_TUN = Math.Min(EL_BOT_TUN, CUT.PT(n).Z)
            Next

            Dim WLindx As Integer
            Dim EL_WL As Double = Water_EL(MyN, N1.x, DS, WLindx)
            If EL_WL <= EL_BOT_TUN Then Exit Sub

            Dim ELIndx As Integer = MyB.LayerIndexAtEL(EL_TOP_TUN)
            'get general soil condition (over three points, ground surface, tunnel crown, tunnel invert.
            Dim ELINDX0, ELINDX1, ELINDX2 As Integer

            ELINDX0 = MyB.LayerIndexAtEL(0.5 * (EL_TOP_TUN + EL_BOT_TUN))
            ELINDX1 = MyB.LayerIndexAtEL(EL_BOT_TUN)

            Dim iSOIL As Integer = MyB.MyLayers(ELIndx).LayerIndx
            Dim iSOIL0 As Integer = MyB.MyLayers(ELINDX0).LayerIndx
            Dim iSOIL1 As Integer = MyB.MyLayers(ELINDX1).LayerIndx
            Dim AfectWIthDraw As Boolean = False
            If MySoils(iSOIL0).SoilType <> SoilType.CLAY Then AfectWIthDraw = True
            If MySoils(iSOIL1).SoilType <> SoilType.CLAY Then AfectWIthDraw = True
            If MySoils(iSOIL).SoilType <> SoilType.CLAY Then AfectWIthDraw = True
            If Not AfectWIthDraw Then Exit Sub

            'Step 1: equivalent tunnel dimension
            Dim tmT As Double = Asett * 4 / Perimeter
            'find a point of expected interaction
            Dim iLim As Double = DS.ProjectInfo.Bottom
            ' Flow bottom: the project bottom, lowered to one diameter below the invert when
            ' needed, then raised to the highest clay layer between the deepest layer and the
            ' invert layer.
            iLim = Math.Min(iLim, EL_BOT_TUN - tmT)
            'check at all bottom levels
            For iL As Integer = MyB.MyLayers.Count - 1 To ELINDX1 Step -1
                If MySoils(MyB.MyLayers(iL).LayerIndx).SoilType = SoilType.CLAY Then
                    iLim = Math.Max(iLim, MyB.MyLayers(iL).EL)
                End If
            Next

            ' R0 is the equivalent radius, H the water height above iLim and H0 the tunnel
            ' mid-height above it.
            Dim R0 As Double = tmT / 2.0#
            Dim H As Double = EL_WL - iLim
            Dim H0 As Double = 0.5 * (EL_TOP_TUN + EL_BOT_TUN) - iLim

            ' Not clamped here, unlike in the 2D path, so values outside 0–100 pass through.
            Dim Ptf As Double = DrawDownPercent / 100

            For n As Integer = 0 To PT.Count - 1
                'check if distance is less then tunnel
                Dim D As Double = PointDistanceToLine(Nref.x, Nref.y, LineAngleRad, PT(n).X, PT(n).Y)
                ' Points closer than R0 use R0, where the logarithm is 0 and the profile sits at
                ' mid-height.
                Dim Rdist As Double = Math.Max(D, R0)

                ' Capped at H, so beyond Ro the profile stays at the tunnel's water level instead
                ' of rising above it.
                Dim tmpELWW As Double = Math.Min(Math.Sqrt(H0 ^ 2 + (H ^ 2 - H0 ^ 2) * Math.Log(2 * nFlow / (nFlow + 1) * Rdist / R0) / Math.Log(2 * nFlow / (nFlow + 1) * Ro / R0)), H) + iLim
                ' The gap is measured from ELW0, the initial level, not from the current ELW.
                Dim tmpDrawDown As Double = (PT(n).ELW0 - tmpELWW) * Ptf
                Dim tmpELW As Double = PT(n).ELW0 - tmpDrawDown
                'assign to BottomModel the value of the confining bottom.
                PT(n).ELW = Math.Min(tmpELW, PT(n).ELW)
                ' Written for every point, overwriting earlier values.
                PT(n).BottomModel = iLim
            Next
        End Sub

        ''' <summary>
        ''' Sets ELW0 and ELW on each point from its own Z. ELW0 lies as far below Z as the initial
        ''' left water level lies below the initial left surface of design section 0. ELW lies as
        ''' far below Z as the stage water level at wall 0 lies below that same surface. Example:
        ''' surface 100, initial water 95, stage water 93 and a point at Z 102 give ELW0 97 and ELW
        ''' 95.
        ''' </summary>
        Public Shared Sub SetInitialWaterLevelsForPTS(ByRef PT As List(Of SettlementPoint), ByRef MyN0 As Integer, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)
            Dim InitialELSurfaceRef As Double
            InitialELSurfaceRef = P3.DesignSections(0).Staging(0).S(0).GetSurfaceELleft
            Dim InitialLeft, InitialRight As Double
            P3.DesignSections(0).Staging(0).S(0).GetLeftRightWaterElev(InitialLeft, InitialRight, 0.0#)
            Dim tempOFF As Double
            ' The stage index is capped at the design section's last stage.
            Dim iStg As Double = Math.Min(MyN, P3.DesignSections(0).GetNumberOfStages)
            Dim WlorigREFR As Double = Water_EL(iStg, P3.DesignSections(0).MyWall(0).X, P3.DesignSections(0), tempOFF)
            Dim wWt As Double = InitialELSurfaceRef - InitialLeft
            Dim LSND As Double = InitialELSurfaceRef - WlorigREFR
            For Each p In PT
                p.ELW0 = p.Z - wWt
                p.ELW = p.Z - LSND
            Next
        End Sub
        ''This algorithm adds the soil loss settlement on point in case some tunnel sections have 2D models.
        Public Shared Sub SetTunnelSegmentLineSettlementsFrom2D_DS(ByRef uL As List(Of UtilityNetwork), ByRef P3 As Project3D_Deep, ByRef MyN As Integer, ByRef PL As List(Of SettlementPoint))
            ' Applies the 2D-section transfer to every segment of every network; only type 1
            ' segments are affected.
            For Each u As UtilityNetwork In uL
                SetTunnelSegmentLineSettlementsFrom2D_DS(u, P3, MyN, PL)
            Next
        End Sub

        ''' <summary>
        ''' Segments not of type 1 are ignored by the callee.
        ''' </summary>
        Public Shared Sub SetTunnelSegmentLineSettlementsFrom2D_DS(ByRef uL As UtilityNetwork, ByRef P3 As Project3D_Deep, ByRef MyN As Integer, ByRef PL As List(Of SettlementPoint))
            For Each o As ItemLineSegment In uL.Items
                SetTunnelSegmentLineSegmentSettlementsFrom2D_DS(o, P3, MyN, PL)
            Next
        End Sub

        ''' <summary>
        ''' For a type 1 segment, finds the design sections crossing its path that have results for
        ''' the stage and orders them by station. It inserts the segment's own vertices as extra
        ''' stations, each carrying an adjacent section's results. Each consecutive pair of stations
        ''' is then interpolated onto the points between them by the 2D-results overload of
        ''' CalculateSettlementOnPointDueToTunnelItemLine.
        ''' </summary>
        Public Shared Sub SetTunnelSegmentLineSegmentSettlementsFrom2D_DS(ByRef o As ItemLineSegment, ByRef P3 As Project3D_Deep, ByRef MyN As Integer, ByRef PL As List(Of SettlementPoint))
            If o.SettlementAnalysisType = 1 Then
                Dim ListOfXpos As New List(Of Double)
                Dim ListOfDesSectIndex As New List(Of Integer)
                Dim ListOf2DTunSett As New List(Of TunnelSettlementResults2D)
                Dim ListOfIntersectionNodes As New List(Of Node3D)
                Dim LstThetaPos As New List(Of Double)
                Dim LnodeList As New List(Of Node3D)
                LnodeList = o.ReturnNodeList()
                '1) find out which sections are intersecting
                For iDS As Integer = 0 To P3.DesignSections.GetUpperBound(0)
                    ' Linked sections are skipped.
                    If Not P3.DesignSections(iDS).LinkToDesignSection Then
                        Dim tempResults As TunnelSettlementResults2D
                        ' Each section supplies results for the earlier of MyN and its own last
                        ' stage.
                        Dim nStage As Integer = Math.Min(MyN, P3.DesignSections(iDS).GetNumberOfStages)
                        ' FE sections supply their surface results instead of the tunnel results.
                        If P3.DesignSections(iDS).UseFE Then
                            tempResults = TunnelSettlementResults2D.GetObjectForStage(P3.DesignSections(iDS).FemSurfaceSettlementResults, nStage)
                        Else
                            tempResults = TunnelSettlementResults2D.GetObjectForStage(P3.DesignSections(iDS).TunnelSettlementResults, nStage)
                        End If

                        If tempResults IsNot Nothing Then
                            Dim tempNODE As New Node3D
                            If P3.DesignSections(iDS).IntersectsLinePath(LnodeList, tempNODE) Then
                                ListOfDesSectIndex.Add(iDS)
                                ' Station of the crossing along the segment's node list.
                                Dim stationXnode As Double = o.GetStationXposAtnode(tempNODE, LnodeList)
                                ListOfXpos.Add(stationXnode)
                                ListOfIntersectionNodes.Add(tempNODE.Clone)
                                LstThetaPos.Add(RAD(P3.DesignSections(iDS).AngleFromY))
                            End If
                        End If
                    End If
                Next
                If ListOfDesSectIndex.Count = 0 Then Exit Sub
                'reorganize in ascending x distance
                If ListOfDesSectIndex.Count > 1 Then
                    ' Exchange sort by station that moves the index, node and angle lists in step,
                    ' so position i still describes one section.
                    Dim tmpX As Double = ListOfXpos(0)
                    For i As Integer = 0 To ListOfDesSectIndex.Count - 2
                        For j As Integer = i + 1 To ListOfDesSectIndex.Count - 1
                            If ListOfXpos(i) > ListOfXpos(j) Then
                                SwapValues(ListOfXpos(i), ListOfXpos(j))
                                SwapValues(ListOfDesSectIndex(i), ListOfDesSectIndex(j))
                                SwapNodes(ListOfIntersectionNodes(i), ListOfIntersectionNodes(j))
                                SwapValues(LstThetaPos(i), LstThetaPos(j))
                            End If
                        Next
                    Next
                End If

                'now produce a list of tunnelSettlement Results that are complying with an ascending distance
                ListOf2DTunSett.Clear()
                ' Results are looked up again in sorted order, so ListOf2DTunSett lines up with
                ' the sorted lists.
                For Each DSint As Integer In ListOfDesSectIndex
                    Dim tempResults As TunnelSettlementResults2D
                    Dim nStage As Integer = Math.Min(MyN, P3.DesignSections(DSint).GetNumberOfStages)
                    If P3.DesignSections(DSint).UseFE Then
                        tempResults = TunnelSettlementResults2D.GetObjectForStage(P3.DesignSections(DSint).FemSurfaceSettlementResults, nStage)
                    Else
                        tempResults = TunnelSettlementResults2D.GetObjectForStage(P3.DesignSections(DSint).TunnelSettlementResults, nStage)
                    End If
                    If tempResults IsNot Nothing Then
                        Dim tunResultClone As New TunnelSettlementResults2D()
                        ' Works on a clone, so setting xREF and extending the points leave the
                        ' stored results unchanged.
                        tunResultClone = tempResults.Clone
                        ' xREF is the section's wall 0 X, the origin of the profile across the
                        ' alignment.
                        tunResultClone.xREF = P3.DesignSections(DSint).MyWall(0).X
                        'ensures that the ground settlement curve resambles a gaussian pattern.
                        tunResultClone.ExtendPointsForNonZeroAtStartEnd()
                        ListOf2DTunSett.Add(tunResultClone)
                    End If
                Next

                'for every polyline node 
                '1) add an XasL
                For i As Integer = 0 To o.Items.Count - 1
                    ' Station of each alignment vertex.
                    Dim nX As Double = o.GetStationXposAtnode(New Node3D() With {.X = o.Items(i).N1.x, .Y = o.Items(i).N1.y}, LnodeList)
                    '2) add to the listOfXpos
                    Dim tempLoc As Integer = -1
                    Dim AlreadyListed As Boolean = False
                    ' A station equal to an entry after rounding to 3 decimals counts as listed;
                    ' this check runs only when there is no exact match.
                    If Not ListOfXpos.Contains(nX) Then
                        For n As Integer = 0 To ListOfXpos.Count - 1
                            If Math.Round(nX, 3) = Math.Round(ListOfXpos(n), 3) Then
                                AlreadyListed = True
                                Exit For
                            End If
                        Next
                    End If
                    If Not AlreadyListed Then
                        Select Case nX
                            ' Before the first crossing, the vertex reuses the first section's
                            ' index, angle and results.
                            Case Is < ListOfXpos(0) '3.1) at the beginning of the tunnel
                                tempLoc = 0
                                ListOfXpos.Insert(tempLoc, nX)
                                ListOfDesSectIndex.Insert(tempLoc, ListOfDesSectIndex(0))
                                LstThetaPos.Insert(tempLoc, LstThetaPos(0))
                                ListOf2DTunSett.Insert(tempLoc, ListOf2DTunSett(0))
                                ListOfIntersectionNodes.Insert(tempLoc, New Node3D() With {.X = o.Items(i).N1.x, .Y = o.Items(i).N1.y, .Z = o.Items(i).N1.z})
                            ' After the last crossing, the vertex reuses the last section's data.
                            Case Is > ListOfXpos(ListOfXpos.Count - 1) '3.2) at the end of the tunnel segment
                                Dim iDSECT As Integer = ListOfXpos.Count - 1
                                ListOfXpos.Add(nX)
                                ListOfDesSectIndex.Add(ListOfDesSectIndex(iDSECT))
                                LstThetaPos.Add(LstThetaPos(iDSECT))
                                ListOf2DTunSett.Add(ListOf2DTunSett(iDSECT))
                                ListOfIntersectionNodes.Add(New Node3D() With {.X = o.Items(i).N1.x, .Y = o.Items(i).N1.y, .Z = o.Items(i).N1.z})
                            Case Else
                                For nx2 As Integer = 1 To ListOfXpos.Count - 1
                                    ' Between two crossings, the vertex takes the data of the
                                    ' following crossing, the entry at tempLoc before insertion.
                                    If nX > ListOfXpos(nx2 - 1) And nX <= ListOfXpos(nx2) Then
                                        tempLoc = nx2
                                        ListOfXpos.Insert(tempLoc, nX)
                                        ListOfDesSectIndex.Insert(tempLoc, ListOfDesSectIndex(tempLoc))
                                        LstThetaPos.Insert(tempLoc, LstThetaPos(tempLoc))
                                        ListOf2DTunSett.Insert(tempLoc, ListOf2DTunSett(tempLoc))
                                        ListOfIntersectionNodes.Insert(tempLoc, New Node3D() With {.X = o.Items(i).N1.x, .Y = o.Items(i).N1.y, .Z = o.Items(i).N1.z})
                                        Exit For
                                    End If
                                Next
                        End Select
                    End If
                Next

                ' One line point per station, with basic dimensions from the segment at that
                ' station and its plan position replaced by the stored node.
                Dim TLine As New List(Of ItemLinePoint)
                Dim iStation As Integer
                For i As Integer = 0 To ListOfXpos.Count - 1
                    Dim IOpoint As ItemLinePoint = o.GetItemLinePointBasicDimensionsAtStation(ListOfXpos(i), iStation)
                    IOpoint.N1 = New sNodeCl() With {.x = ListOfIntersectionNodes(i).X, .y = ListOfIntersectionNodes(i).Y}
                    TLine.Add(IOpoint)
                Next
                'calculate settlements based on 2D results
                For m As Integer = 0 To ListOfXpos.Count - 2
                    ' Consecutive stations form the legs, and each leg blends its two stored 2D
                    ' profiles.
                    CalculateSettlementOnPointDueToTunnelItemLine(TLine(m), TLine(m + 1), ListOf2DTunSett(m), ListOf2DTunSett(m + 1), PL, P3)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Same crossing search and ascending sort as
        ''' SetTunnelSegmentLineSegmentSettlementsFrom2D_DS; returns the section indices and,
        ''' through xpos, their stations. Returns Nothing when none cross, with xpos still replaced
        ''' by a new, empty list.
        ''' </summary>
        Public Shared Function ReturnSortedIntersectingDesignSectionListWithXpos(ByRef o As ItemLineSegment, ByRef MyN As Integer, ByRef P3 As Project3D_Deep, ByRef xpos As List(Of Double)) As List(Of Integer)
            Dim ListOfDesSectIndex As New List(Of Integer)
            Dim ListOf2DTunSett As New List(Of TunnelSettlementResults2D)
            Dim ListOfIntersectionNodes As New List(Of Node3D)
            Dim LstThetaPos As New List(Of Double)
            xpos = New List(Of Double)
            Dim LnodeList As New List(Of Node3D)
            LnodeList = o.ReturnNodeList()
            '1) find out which sections are intersecting
            For iDS As Integer = 0 To P3.DesignSections.GetUpperBound(0)
                If Not P3.DesignSections(iDS).LinkToDesignSection Then
                    Dim tempResults As TunnelSettlementResults2D
                    Dim nStage As Integer = Math.Min(MyN, P3.DesignSections(iDS).GetNumberOfStages)
                    If P3.DesignSections(iDS).UseFE Then
                        tempResults = TunnelSettlementResults2D.GetObjectForStage(P3.DesignSections(iDS).FemSurfaceSettlementResults, nStage)
                    Else
                        tempResults = TunnelSettlementResults2D.GetObjectForStage(P3.DesignSections(iDS).TunnelSettlementResults, nStage)
                    End If

                    If tempResults IsNot Nothing Then
                        Dim tempNODE As New Node3D
                        If P3.DesignSections(iDS).IntersectsLinePath(LnodeList, tempNODE) Then
                            ListOfDesSectIndex.Add(iDS)
                            Dim stationXnode As Double = o.GetStationXposAtnode(tempNODE, LnodeList)
                            xpos.Add(stationXnode)
                            ListOfIntersectionNodes.Add(tempNODE.Clone)
                            LstThetaPos.Add(RAD(P3.DesignSections(iDS).AngleFromY))
                        End If
                    End If
                End If
            Next
            If ListOfDesSectIndex.Count = 0 Then Return Nothing
            'reorganize in ascending x distance
            If ListOfDesSectIndex.Count > 1 Then
                Dim tmpX As Double = xpos(0)
                For i As Integer = 0 To ListOfDesSectIndex.Count - 2
                    For j As Integer = i + 1 To ListOfDesSectIndex.Count - 1
                        If xpos(i) > xpos(j) Then
                            SwapValues(xpos(i), xpos(j))
                            SwapValues(ListOfDesSectIndex(i), ListOfDesSectIndex(j))
                            SwapNodes(ListOfIntersectionNodes(i), ListOfIntersectionNodes(j))
                            SwapValues(LstThetaPos(i), LstThetaPos(j))
                        End If
                    Next
                Next
            End If

            Return ListOfDesSectIndex
        End Function
        ''' <summary>
        ''' Transfers two stored 2D profiles onto the points of PL between two stations. The band's
        ''' width at each end comes from the profile's extent around xREF. Each profile is placed
        ''' along its end line through the station node, and then the same angular or along-line
        ''' blend as the other leg methods is applied. DV, DX and DY accumulate.
        ''' </summary>
        Public Shared Sub CalculateSettlementOnPointDueToTunnelItemLine(ByRef t1 As ItemLinePoint, ByRef t2 As ItemLinePoint, ByRef Settl1 As TunnelSettlementResults2D, ByRef Settl2 As TunnelSettlementResults2D, ByRef PL As List(Of SettlementPoint), ByRef P3 As Project3D_Deep)
            Dim N1, N2 As New sNodeCl
            N1 = t1.N1.clone
            Dim N1N As New Node3D() With {.X = N1.x, .Y = N1.y, .Z = N1.z}
            N2 = t2.N1.clone
            Dim N2N As New Node3D() With {.X = N2.x, .Y = N2.y, .Z = N2.z}
            Dim BL As Double = Math.Sqrt((N2.x - N1.x) ^ 2 + (N2.y - N1.y) ^ 2)
            If BL = 0.0# Then Exit Sub

            Dim thetaMIN As Double = FindAnglefromX(N1, N2)

            Dim XL1 As Double
            Dim XR1 As Double
            Dim XL2 As Double
            Dim XR2 As Double
            ' XL is the signed distance from xREF to the first profile point (negative when that
            ' point has smaller X), and XR the distance to the last. Example: xREF 50 with points
            ' from 20 to 110 gives XL −30 and XR 60.
            XL1 = -(Settl1.xREF - Settl1.P(0).X)
            XR1 = Settl1.P(Settl1.P.Count - 1).X - Settl1.xREF

            XL2 = -(Settl2.xREF - Settl2.P(0).X)
            XR2 = Settl2.P(Settl2.P.Count - 1).X - Settl2.xREF

            'create pL1 and pL2
            Dim SurfaceArea As New List(Of NODE)
            ' EL1 and EL2 stay 0; only plan coordinates are passed to PointInPolygon.
            Dim EL1, EL2 As Double
            SurfaceArea.Add(New NODE() With {.X = N1.x + t1.DIR.x * XL1, .Y = N1.y + t1.DIR.y * XL1, .Z = EL1})
            SurfaceArea.Add(New NODE() With {.X = N1.x + t1.DIR.x * XR1, .Y = N1.y + t1.DIR.y * XR1, .Z = EL1})

            SurfaceArea.Add(New NODE() With {.X = N2.x + t2.DIR.x * XR2, .Y = N2.y + t2.DIR.y * XR2, .Z = EL2})
            SurfaceArea.Add(New NODE() With {.X = N2.x + t2.DIR.x * XL2, .Y = N2.y + t2.DIR.y * XL2, .Z = EL2})

            'start the hunt for the points.
            Dim LstID As New List(Of SettlementPoint)
            Dim LstITargetPL As New List(Of Integer)
            Dim iStart As Integer = -1
            For Each SetPt In PL
                iStart += 1
                If PointInPolygon(SurfaceArea, SetPt.x, SetPt.y) Then
                    LstID.Add(SetPt)
                    LstITargetPL.Add(iStart)
                End If
            Next
            If LstID.Count = 0 Then Exit Sub


            '3) create points on surface 1 (left) 
            Dim PTsur1 As New List(Of SettlementPoint)
            Dim PTsur2 As New List(Of SettlementPoint)
            Dim ThetaSurf1 As Double = FindAnglefromX(SurfaceArea(0), SurfaceArea(1))
            Dim ThetaSurf2 As Double = FindAnglefromX(SurfaceArea(3), SurfaceArea(2))
            ' With OptOrientDX False, each profile point keeps its DXPT value as a signed DX,
            ' which the blend below projects with the end-line directions.
            PTsur1 = SetSettlementPointsFromOriented2DTunnelSettlementResults(Settl1, N1N, ThetaSurf1, False)
            PTsur2 = SetSettlementPointsFromOriented2DTunnelSettlementResults(Settl2, N2N, ThetaSurf2, False)

            'create DXPL for each surface
            Dim Theta1 As Double = FindAnglefromX(SurfaceArea(0), SurfaceArea(1))
            Dim Theta2 As Double = FindAnglefromX(SurfaceArea(3), SurfaceArea(2))

            Dim M1, M2 As Double
            Dim m1_INF As Double
            Dim m2_INF As Double

            If Math.Cos(Theta1) <> 0.0# Then
                M1 = Math.Tan(Theta1)
            Else
                m1_INF = -1.0#
            End If
            If Math.Cos(Theta2) <> 0.0# Then
                M2 = Math.Tan(Theta2)
            Else
                m2_INF = -1.0#
            End If
            Dim Cs1 As Double = Math.Cos(Theta1)
            Dim Ss1 As Double = Math.Sin(Theta1)
            Dim Cs2 As Double = Math.Cos(Theta2)
            Dim Ss2 As Double = Math.Sin(Theta2)

            '2) create intersection point
            Dim pINT As NODE
            Dim INTR As Boolean = LinesInfiniteIntersect(SurfaceArea(0).X, SurfaceArea(0).Y, M1, m1_INF, SurfaceArea(3).X, SurfaceArea(3).Y, M2, m2_INF, pINT.X, pINT.Y)

            'create DXPL for each surface
            Dim DXPL1(), DDXPL1_DY(), DDXPL1_DDY() As Double
            Dim DXPL2(), DDX2PL2_DY(), DDY2PL2_DDY() As Double
            SettlementPoint.GenerateRatioPointsFromStartLinearPlan(PTsur1, DXPL1, DDXPL1_DY, DDXPL1_DDY)
            SettlementPoint.GenerateRatioPointsFromStartLinearPlan(PTsur2, DXPL2, DDX2PL2_DY, DDY2PL2_DDY)


            'finish filling in points
            If INTR Then
                'establish angle
                Dim Theta11 As Double = FindAnglefromX(pINT, SurfaceArea(0))
                Dim Theta22 As Double = FindAnglefromX(pINT, SurfaceArea(3))
                Dim deltaTHETA As Double = Theta22 - Theta11
                If Theta11 <> Theta22 Then
                    'check all the points
                    For Each iT As Integer In LstITargetPL
                        Dim pT As NODE
                        pT = New NODE
                        pT.X = PL(iT).x
                        pT.Y = PL(iT).y
                        Dim VertexL As Double
                        Dim VertexDIR As Double
                        VertexL = Node_Distance(pINT, pT)
                        VertexDIR = FindAnglefromX(pINT, pT)
                        Dim R1, R2 As NODE
                        VectorLineSegmentIntersect(pT, VertexDIR, SurfaceArea(0), SurfaceArea(3), R1, False)
                        VectorLineSegmentIntersect(pT, VertexDIR, SurfaceArea(1), SurfaceArea(2), R2, False)
                        Dim LenLine As Double = Node_DistancePlan(R2, R1)
                        If LenLine > 0.0# Then
                            Dim Rx As Double = Node_DistancePlan(R1, pT)
                            Dim RAT As Double = Rx / LenLine
                            'find vloss for the current point on the vertex line
                            Dim DistIndx As Integer
                            Dim Vloss1, Vloss2 As Double
                            DistIndx = 0
                            Find_VALatX(DXPL1, DDXPL1_DY, RAT, Vloss1, DistIndx)
                            DistIndx = 0
                            Find_VALatX(DXPL2, DDX2PL2_DY, RAT, Vloss2, DistIndx)
                            PL(iT).DV += (Vloss1 + (Vloss2 - Vloss1) * Math.Abs((VertexDIR - Theta11) / deltaTHETA))


                            DistIndx = 0
                            Dim DX1, DX2, DDX As Double
                            Find_VALatX(DXPL1, DDXPL1_DDY, RAT, DX1, DistIndx)
                            DistIndx = 0
                            Find_VALatX(DXPL2, DDY2PL2_DDY, RAT, DX2, DistIndx)
                            DDX = DX1 + (DX2 - DX1) * Math.Abs((VertexDIR - Theta11) / deltaTHETA)
                            PL(iT).DX += DDX * (Cs1 + RAT * (Cs2 - Cs1))
                            PL(iT).DY += DDX * (Ss1 + RAT * (Ss2 - Ss1))
                        End If

                    Next
                End If
            Else

                For Each iT As Integer In LstITargetPL
                    Dim pT As NODE
                    pT = New NODE
                    Dim V_DIST As Double
                    Dim proj_point As Boolean = FindProjectionPointToLine(N1.y, N1.x, thetaMIN, PL(iT).x, PL(iT).y, pT.X, pT.Y)
                    If proj_point Then
                        V_DIST = Math.Sqrt((pT.X - N1.x) ^ 2 + (pT.Y - N1.y) ^ 2)
                        Dim projTheta As Double = FindAnglefromX(pT.X, pT.Y, PL(iT).x, PL(iT).y)
                        Dim R1, R2 As NODE
                        VectorLineSegmentIntersect(pT, projTheta, SurfaceArea(0), SurfaceArea(3), R1, False)
                        VectorLineSegmentIntersect(pT, projTheta, SurfaceArea(1), SurfaceArea(2), R2, False)
                        Dim LenLine As Double = Node_DistancePlan(R2, R1)
                        Dim Ppoint As NODE
                        Ppoint = New NODE
                        Ppoint.X = PL(iT).x
                        Ppoint.Y = PL(iT).y
                        If LenLine > 0.0# Then
                            Dim Rx As Double = Node_DistancePlan(R1, Ppoint)
                            Dim RAT As Double = Rx / LenLine
                            'find vloss for the current point on the vertex line
                            Dim DistIndx As Integer
                            Dim Vloss1, Vloss2 As Double
                            DistIndx = 0
                            Find_VALatX(DXPL1, DDXPL1_DY, RAT, Vloss1, DistIndx)
                            DistIndx = 0
                            Find_VALatX(DXPL2, DDX2PL2_DY, RAT, Vloss2, DistIndx)
                            PL(iT).DV += (Vloss1 + (Vloss2 - Vloss1) * V_DIST / BL)


                            DistIndx = 0
                            Dim DX1, DX2, DDX As Double
                            Find_VALatX(DXPL1, DDXPL1_DDY, RAT, DX1, DistIndx)
                            DistIndx = 0
                            Find_VALatX(DXPL2, DDY2PL2_DDY, RAT, DX2, DistIndx)
                            DDX = DX1 + (DX2 - DX1) * V_DIST / BL
                            PL(iT).DX += DDX * (Cs1)
                            PL(iT).DY += DDX * (Ss1)
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Places a stored 2D profile in plan: each point's X offset from xREF is rotated by
        ''' THETArad and moved to nINT. Z, settlement (P.Y) and horizontal movement (DXPT) are
        ''' copied, so DXPT must have at least as many entries as P.
        ''' </summary>
        Public Shared Function SetSettlementPointsFromOriented2DTunnelSettlementResults(ByRef r As TunnelSettlementResults2D, ByRef nINT As Node3D, ByRef THETArad As Double, ByRef OptOrientDX As Boolean) As List(Of SettlementPoint)
            SetSettlementPointsFromOriented2DTunnelSettlementResults = New List(Of SettlementPoint)
            For i As Integer = 0 To r.P.Count - 1
                Dim TempP As New SettlementPoint
                Dim temN As New Node3D
                'set projected point
                temN.X = r.P(i).X - r.xREF
                temN.Y = 0.0#
                temN.Z = r.P(i).Z
                'rotate point
                If THETArad <> 0.0# Then
                    Rotate_Coordinates(temN, r.xREF, 0.0#, THETArad)
                End If
                temN.X += nINT.X
                temN.Y += nINT.Y
                'set xy position of the point after being translated and rotated
                TempP.x = temN.X
                TempP.y = temN.Y
                TempP.z = r.P(i).Z
                ' P.Y holds the settlement value produced by the 2D section path.
                TempP.DV = r.P(i).Y
                TempP.DXY = r.DXPT(i)
                ' When True, DX and DY split DXY along THETArad; otherwise all of it goes to DX
                ' and DY is left as it was.
                If OptOrientDX Then
                    TempP.DX = TempP.DXY * Math.Cos(THETArad)
                    TempP.DY = TempP.DXY * Math.Sin(THETArad)
                Else
                    TempP.DX = TempP.DXY
                End If

                SetSettlementPointsFromOriented2DTunnelSettlementResults.Add(TempP)
            Next
        End Function
    End Class

    ''' <summary>
    ''' Surface results of one 2D stage, kept per design section. P holds the surface points, ELw
    ''' the lowered water levels and DXPT the horizontal movement, all sharing one index when
    ''' filled.
    ''' </summary>
    Public Class TunnelSettlementResults2D
        Public StageNumber As Integer 'represents the stage number for which this object is valid
        ''' <summary>
        ''' X is the position, Z the ground elevation and Y the settlement, as read by
        ''' SuperImposeOnStageSettlements and the 3D transfer.
        ''' </summary>
        Public P As New List(Of NODE)
        ''' <summary>
        ''' Empty when no drawdown was applied at that stage.
        ''' </summary>
        Public ELw As New List(Of Double)
        ''' <summary>
        ''' Horizontal movement per point of P; ExtendPointsForNonZeroAtStartEnd and GetDXAtX rely
        ''' on it matching P in length and order.
        ''' </summary>
        Public DXPT As New List(Of Double)
        ''' <summary>
        ''' Plan X of the reference wall. The 3D transfer sets it on its clones and uses it to
        ''' centre the profile on an alignment.
        ''' </summary>
        Public xREF As Double
        ''' <summary>
        ''' Nodes are copied through Copy_Node3D into new NODE objects, and the ELw and DXPT values
        ''' are appended into new lists.
        ''' </summary>
        Public Function Clone() As TunnelSettlementResults2D
            Dim R As New TunnelSettlementResults2D
            R.StageNumber = Me.StageNumber
            For Each pn As NODE In Me.P
                Dim tmp As New NODE
                Copy_Node3D(pn, tmp)
                R.P.Add(tmp)
            Next

            If ELw IsNot Nothing Then
                R.ELw.AddRange(ELw)
            End If
            If DXPT IsNot Nothing Then
                R.DXPT.AddRange(DXPT)
            End If
            R.xREF = Me.xREF

            Return R
        End Function
        ''' <summary>
        ''' Position of the first entry for stage MyN, or −1 when L is Nothing or has no such entry.
        ''' </summary>
        Public Shared Function GetIndexForStage(ByRef L As List(Of TunnelSettlementResults2D), ByRef MyN As Integer) As Integer
            If L Is Nothing Then Return -1
            For n As Integer = 0 To L.Count - 1
                If L(n).StageNumber = MyN Then Return n
            Next
            Return -1
        End Function
        Public Shared Function GetObjectForStage(ByRef L As List(Of TunnelSettlementResults2D), ByRef MyN As Integer) As TunnelSettlementResults2D
            Dim curIndex As Integer = GetIndexForStage(L, MyN)
            If curIndex < 0 Then Return Nothing
            Return L(curIndex)
        End Function

        ''' <summary>
        ''' Starts from the function variable's implicit 0, so a profile with only negative Y values
        ''' returns 0.
        ''' </summary>
        Public Function GetMaxDY() As Double
            If P Is Nothing Then Return 0
            If P.Count = 0 Then Return 0
            For n As Integer = 0 To P.Count - 1
                GetMaxDY = Math.Max(GetMaxDY, P(n).Y)
            Next n
        End Function
        ''' <summary>
        ''' Largest GetMaxDY over all stages, or 0 for a null or empty list.
        ''' </summary>
        Public Shared Function GetMaxDY(ByRef L As List(Of TunnelSettlementResults2D)) As Double
            If L Is Nothing Then Return 0
            If L.Count = 0 Then Return 0
            For Each r As TunnelSettlementResults2D In L
                GetMaxDY = Math.Max(GetMaxDY, r.GetMaxDY)
            Next
        End Function
        ''' <summary>
        ''' Linear interpolation of Y between the two points bracketing MyX. Returns 0 outside the X
        ''' range or with fewer than two points; points must be in ascending X.
        ''' </summary>
        Public Function GetSettlementAtX(ByRef MyX As Double) As Double
            If P Is Nothing Then Return 0
            If P.Count <= 1 Then Return 0
            If MyX < P(0).X Then Return 0
            If MyX > P(P.Count - 1).X Then Return 0
            For n As Integer = 0 To P.Count - 2
                If MyX >= P(n).X And MyX <= P(n + 1).X Then
                    Return Find_VALinBetweenX(MyX, P(n).X, P(n).Y, P(n + 1).X, P(n + 1).Y)
                End If
            Next
            Return 0
        End Function
        ''' <summary>
        ''' Like GetMaxDY, it never returns less than 0.
        ''' </summary>
        Public Function GetMaxDX() As Double
            If DXPT Is Nothing Then Return 0
            If DXPT.Count = 0 Then Return 0
            For n As Integer = 0 To DXPT.Count - 1
                GetMaxDX = Math.Max(GetMaxDX, DXPT(n))
            Next n
        End Function
        ''' <summary>
        ''' Starts from 0, so it never returns more than 0.
        ''' </summary>
        Public Function GetMinDX() As Double
            If DXPT Is Nothing Then Return 0
            If DXPT.Count = 0 Then Return 0
            For n As Integer = 0 To DXPT.Count - 1
                GetMinDX = Math.Min(GetMinDX, DXPT(n))
            Next n
        End Function
        ''' <summary>
        ''' Same bracketing as GetSettlementAtX but interpolating DXPT, which must have an entry for
        ''' each point.
        ''' </summary>
        Public Function GetDXAtX(ByRef MyX As Double) As Double
            If P Is Nothing Then Return 0
            If P.Count <= 1 Then Return 0
            If MyX < P(0).X Then Return 0
            If MyX > P(P.Count - 1).X Then Return 0
            For n As Integer = 0 To P.Count - 2
                If MyX >= P(n).X And MyX <= P(n + 1).X Then
                    Return Find_VALinBetweenX(MyX, P(n).X, DXPT(n), P(n + 1).X, DXPT(n + 1))
                End If
            Next
            Return 0
        End Function
        'ensures that the ground settlement curve resambles a gaussian pattern.
        Public Sub ExtendPointsForNonZeroAtStartEnd()
            ' Adds two points at each end whose value is not zero: one at half the end value and
            ' one at zero farther out, so the profile tapers to zero. The offset temp_rx is where
            ' the end segment's slope, continued, reaches half the end value, capped at twice the
            ' plan width; the zero point lies 3·temp_rx out. Example: last Y values 0.03 then 0.02
            ' over ΔX 5 give slope 0.002 and temp_rx 5. A flat end uses a quarter of the plan
            ' width. At least two points are needed.
            Dim m, ANGLE As Double
            Dim nextDIR As Integer = 2
            Dim BL As Double = 3.0#
            Dim last As Integer = P.Count - 1
            ' Plan width of the profile, used for the flat-end case and for the cap.
            Dim bLinPlan As Double = P(last).X - P((0)).X
            'if the last point has an elevation then add points.
            If P(last).Y <> 0 Then
                ANGLE = -(P(last).Y - P(last - 1).Y) / (P(last).X - P(last - 1).X)
                Dim temp_rx As Double
                If Not ANGLE = 0 Then
                    temp_rx = 0.5 * P(last).Y / ANGLE
                Else
                    'set the perpendicular to half
                    ANGLE = P(last).Y / (bLinPlan / nextDIR)
                    temp_rx = 0.5 * P(last).Y / ANGLE
                End If
                temp_rx = Math.Abs(temp_rx)
                temp_rx = Math.Min(temp_rx, bLinPlan * nextDIR)
                Dim tempNODE1 As New NODE
                tempNODE1.X = P(last).X + temp_rx
                tempNODE1.Y = P(last).Y * 0.5
                tempNODE1.Z = P(last).Z
                ' DXPT also gets half and zero values, so it stays aligned with P.
                DXPT.Add(0.5 * DXPT(last))
                P.Add(tempNODE1)

                Dim TempNODE2 As New NODE
                TempNODE2.X = P(last).X + temp_rx * 3
                TempNODE2.Y = 0.0#
                TempNODE2.Z = P(last).Z
                DXPT.Add(0.0#)
                P.Add(TempNODE2)
                ' ELw repeats its last level twice when present; a mismatched ELw raises inside
                ' the Try, and the error is ignored.
                If ELw IsNot Nothing Then
                    Try
                        ELw.Add(ELw(last))
                        ELw.Add(ELw(last))
                    Catch ex As Exception

                    End Try

                End If

            End If
            'if the first point has an elevation
            If P(0).Y <> 0 Then
                ' Same rule at the start, using the slope of the first segment.
                m = -(P(1).Y - P(0).Y) / (P(1).X - P(0).X)
                Dim temp_rx As Double
                If Not m = 0 Then
                    temp_rx = 0.5 * P(0).Y / m
                Else
                    'set the perpendicular to half
                    m = P(0).Y / (bLinPlan / nextDIR)
                    temp_rx = 0.5 * P(0).Y / m
                End If
                temp_rx = Math.Abs(temp_rx)
                temp_rx = Math.Min(temp_rx, bLinPlan * nextDIR)
                Dim tempNODE1 As New NODE
                tempNODE1.X = P(0).X - temp_rx
                tempNODE1.Y = P(0).Y * 0.5
                tempNODE1.Z = P(0).Z
                ' Inserts at the front, so the zero point inserted next ends up first.
                DXPT.Insert(0, 0.5 * DXPT(0))
                P.Insert(0, tempNODE1)

                Dim TempNODE2 As NODE
                TempNODE2 = New NODE
                ' After the first insertion, P(1) is the original first point, so the zero point
                ' lies 3·temp_rx before it.
                TempNODE2.X = P((1)).X - temp_rx * 3
                TempNODE2.Y = 0.0#
                TempNODE2.Z = P(last).Z
                DXPT.Insert(0, 0.0#)
                P.Insert(0, TempNODE2)

            End If

        End Sub

    End Class
End Module
