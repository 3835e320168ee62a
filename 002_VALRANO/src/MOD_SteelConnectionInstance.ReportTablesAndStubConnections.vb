' Builds the report tables and helper values for steel strut-to-waler and waler-to-waler
' connections, and drives regeneration of the project's connection list. Each table is a
' two-dimensional string array indexed as (column, row), with one or two header rows before the
' data rows. The tables read checks already stored on each connection and on its per-stage results
' (RES) rather than computing them. The critical-stage finders scan RES for the largest ratio and
' look that stage up again by number. On the generator side, RegenAll first prunes connections
' whose members no longer resolve or fit, then sets strut connections at both ends of each strut,
' then waler-to-waler connections.
Imports VALRANO.MOD_Draw2DPlan
Imports System.Math
Imports VALRANO.MODprojectInfo
Imports VALRANO.MOD_RC_Slab
Imports VALRANO.MOD_Struts3D
Imports GeometryLibNet
Imports VALRANO.MOD_Element2D
Imports VALRANO.MOD_SlopeStabl
Imports VALRANO.MOD_SteelBeams
Imports VALRANO.MOD_SteelConnectionDeep
Imports VALRANO.MOD_Wales3D
Imports VALRANO.MOD_SteelConnectionData
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MODprojectGLOBAL
Imports VALRANO.MOD_Wales
Imports CBIOS4NET
Imports VALRANO.MOD_WallPerimeters
Imports VALRANO.MOD_Struts
Partial Module MOD_SteelConnectionInstance
      Partial Public Class SteelConnectionInstance
            '   -----------OUTPUTS------------

            Public Function ReturnStiffenerDescribe(ByRef MyI As ProjectInformation) As String
                  ' Describes stiffeners as count x height x width x thickness using only the
                  ' first stiffener's dimensions, so every stiffener is shown with that one size;
                  ' e.g. 4 stiffeners of 200, 100, 10 give "4x200 x100x10 " followed by UnitD.
                  Dim v As String
                  ' No stiffeners gives a dash, so the table cell is never left empty.
                  If Me.Stiffeners.Count = 0 Then
                        Return "-"
                  Else
                        v = Me.Stiffeners.Count & "x" & Math.Round(Me.Stiffeners(0).Height, MyI.RoundDX) & " x"
                        v += Math.Round(Me.Stiffeners(0).Width, MyI.RoundDX) & "x" & Math.Round(Me.Stiffeners(0).T, MyI.RoundDX) & " " & MyI.UnitD
                  End If
                  Return v
            End Function

            Public Shared Function PrepareSummaryTableReport(ByRef MyI As ProjectInformation,
                                                        ByRef L As List(Of SteelConnectionInstance),
                                                        ByRef ShowAll As Boolean,
                                                        ByRef z As Double,
                                                        ByRef P3 As Project3D_Deep) As String(,)
                  Dim Cnt, I As Integer
                  Cnt = L.Count
                  ' When not showing all, only connections whose elevation Z is within tolerance
                  ' 0.5 of z, as judged by VAL_IsWithinTolerance, are counted; the same test
                  ' filters the rows below, so the count and the filled rows match.
                  If ShowAll = False Then
                        Cnt = 0
                        For Each kk1 In L
                              If Mod_Math.VAL_IsWithinTolerance(kk1.Z, z, 0.5) Then
                                    Cnt += 1
                              End If
                        Next
                  End If
                  ' The array is indexed (column, row): 11 columns, with rows 0 and 1 as headers,
                  ' so an upper bound of Cnt + 1 gives exactly Cnt data rows at indices 2 to Cnt +
                  ' 1. With no matching connections only the two header rows exist.
                  Dim SummaryTable As String(,) = New String(10, Cnt + 1) {}
                  SummaryTable(0, I) = "Name"
                  SummaryTable(1, I) = "Waler"
                  SummaryTable(2, I) = "S: Strut"
                  SummaryTable(3, I) = "EL."
                  SummaryTable(4, I) = "Weld"
                  SummaryTable(5, I) = "Weld L"
                  SummaryTable(6, I) = "Stiffeners"
                  ' Columns 7 to 9 share a top header; the second header row names which ratio
                  ' each column holds.
                  SummaryTable(7, I) = "STR RAT."
                  SummaryTable(8, I) = "STR RAT."
                  SummaryTable(9, I) = "STR RAT"
                  SummaryTable(10, I) = "Stub"
                  I += 1
                  SummaryTable(0, I) = " "
                  SummaryTable(1, I) = "Name"
                  SummaryTable(2, I) = "W: Waler"
                  SummaryTable(3, I) = "(" & MyI.UnitL & ")"
                  SummaryTable(4, I) = "(" & MyI.UnitD & ")"
                  SummaryTable(5, I) = "(" & MyI.UnitD & ")"
                  SummaryTable(6, I) = "Describe"
                  SummaryTable(7, I) = "Welds"
                  SummaryTable(8, I) = "Stiffeners"
                  SummaryTable(9, I) = "Stub"
                  SummaryTable(10, I) = "Descr."
                  ' Both branches fill the same columns. In this one the column 2 name carries an
                  ' S: or W: prefix telling strut from waler, while the filtered branch writes the
                  ' bare name.
                  If ShowAll = True Then
                        For Each i11 In L
                              I += 1
                              SummaryTable(0, I) = i11.NAME
                              SummaryTable(1, I) = WaleSegment.ReturnFromTag(P3.WaleSegments, i11.WALER_TAG).Name
                              ' Type 0 means STRUT_TAG names a 3D strut and type 1 means it names
                              ' another wale segment; any other value leaves this cell unset.
                              Select Case i11.STRUT_TAG_TYPE
                                    Case 0
                                          SummaryTable(2, I) = "S: " & Strut3DD.ReturnFromTag(P3.Struts3D, i11.STRUT_TAG).Name
                                    Case 1
                                          SummaryTable(2, I) = "W: " & WaleSegment.ReturnFromTag(P3.WaleSegments, i11.STRUT_TAG).Name
                              End Select
                              SummaryTable(3, I) = Math.Round(i11.Z, 3)
                              ' Weld size is shown with one more decimal than the other D
                              ' dimensions.
                              SummaryTable(4, I) = Math.Round(i11.BaseWeld, MyI.RoundDX + 1)
                              SummaryTable(5, I) = Math.Round(i11.ReturnWeldLength, MyI.RoundDX)
                              SummaryTable(6, I) = i11.ReturnStiffenerDescribe(MyI)
                              SummaryTable(7, I) = Math.Round(i11.WeldStressRatioMax, 3)
                              SummaryTable(8, I) = Math.Round(i11.StiffenerCheckMax, 3)
                              ' The stub ratio column shows the larger of the axial member and
                              ' axial shear checks; e.g. 0.62 and 0.71 show 0.71.
                              SummaryTable(9, I) = Math.Round(Max(i11.ConnectorAxialMemberStressCheckMax, i11.ConnectorAxialShearStressCheckMax), 3)


                              ' The stub description uses the global Project3D.GeneralInfo rather
                              ' than the MyI passed in.
                              SummaryTable(10, I) = i11.ReturnStubConnectorDescription(Project3D.GeneralInfo)
                        Next
                  Else
                        For Each ii In L
                              If Mod_Math.VAL_IsWithinTolerance(ii.Z, z, 0.5) = True Then
                                    I += 1
                                    SummaryTable(0, I) = ii.NAME
                                    SummaryTable(1, I) = WaleSegment.ReturnFromTag(P3.WaleSegments, ii.WALER_TAG).Name
                                    Select Case ii.STRUT_TAG_TYPE
                                          Case 0
                                                SummaryTable(2, I) = Strut3DD.ReturnFromTag(P3.Struts3D, ii.STRUT_TAG).Name
                                          Case 1
                                                SummaryTable(2, I) = WaleSegment.ReturnFromTag(P3.WaleSegments, ii.STRUT_TAG).Name
                                    End Select
                                    SummaryTable(3, I) = Math.Round(ii.Z, 3)
                                    SummaryTable(4, I) = Math.Round(ii.BaseWeld, MyI.RoundDX + 1)
                                    SummaryTable(5, I) = Math.Round(ii.ReturnWeldLength, MyI.RoundDX)
                                    SummaryTable(6, I) = ii.ReturnStiffenerDescribe(MyI)
                                    SummaryTable(7, I) = Math.Round(ii.WeldStressRatioMax, 3)
                                    SummaryTable(8, I) = Math.Round(ii.StiffenerCheckMax, 3)
                                    SummaryTable(9, I) = Math.Round(Max(ii.ConnectorAxialMemberStressCheckMax, ii.ConnectorAxialShearStressCheckMax), 3)
                                    SummaryTable(10, I) = ii.ReturnStubConnectorDescription(Project3D.GeneralInfo)
                              End If
                        Next
                  End If
                  Return SummaryTable
            End Function
            ''' <summary>
            ''' Fixed 4 by 4 table: a header row plus three stub results (axial member, shear along
            ''' welds, weld). Each shows its strength rounded by RoundF and its check ratio to three
            ''' decimals, all read from the stage results RS passed in.
            ''' </summary>
            Public Function PrepareStubResultsTable(ByRef MyI As ProjectInformation, ByRef RS As SteelConnectionDeepResults) As String(,)
                  Dim StubResultsTable As String(,) = New String(3, 3) {}
                  Dim I As Integer
                  StubResultsTable(0, I) = " "
                  StubResultsTable(1, I) = "Units"
                  StubResultsTable(2, I) = "Value"
                  StubResultsTable(3, I) = "Stress Check"
                  I += 1
                  StubResultsTable(0, I) = "Axial Strength"
                  StubResultsTable(1, I) = "(" & MyI.UnitF & ")"
                  StubResultsTable(2, I) = Math.Round(RS.RES.Stub_AxialMemberStrength, MyI.RoundF)
                  StubResultsTable(3, I) = Math.Round(RS.RES.Stub_AxialMemberStressCheck, 3)
                  I += 1
                  StubResultsTable(0, I) = "Shear strength (along welds)"
                  StubResultsTable(1, I) = "(" & MyI.UnitF & ")"
                  StubResultsTable(2, I) = Math.Round(RS.RES.Stub_AxialShearStrength, MyI.RoundF)
                  StubResultsTable(3, I) = Math.Round(RS.RES.Stub_AxialShearStrengthCheck, 3)
                  I += 1
                  StubResultsTable(0, I) = "Weld strength strength"
                  StubResultsTable(1, I) = "(" & MyI.UnitF & ")"
                  StubResultsTable(2, I) = Math.Round(RS.RES.Stub_WeldResistanceProvided, MyI.RoundF)
                  StubResultsTable(3, I) = Math.Round(RS.RES.Stub_WeldResistanceStressCheck, 3)
                  Return StubResultsTable
            End Function

            Public Function PrepareWeldTable(ByRef MyI As ProjectInformation) As String(,)
                  ' Q + 1 equals the weld count, so rows run from 0 to Count: row 0 is the header
                  ' and the welds fill rows 1 onward. With no welds, only the header remains.
                  Dim Q As Integer = StrutWelds.Count - 1
                  Dim WeldTable As String(,) = New String(2, Q + 1) {}
                  WeldTable(0, 0) = "Weld Number"
                  WeldTable(1, 0) = "Length (" & MyI.UnitD & ")"
                  WeldTable(2, 0) = "Location"
                  Dim I As Integer
                  For Each Wi In StrutWelds
                        I += 1
                        ' The weld number is the 1-based row index, not a stored identifier, so it
                        ' follows list order.
                        WeldTable(0, I) = I
                        WeldTable(1, I) = Math.Round(Wi.L, MyI.RoundDX)
                        ' Location text comes from the weld's SideIndex.
                        WeldTable(2, I) = Weld.LocationDescription(Wi.SideIndex)
                  Next
                  Return WeldTable
            End Function

            Public Function PrepareStiffenerResultTable(v As SteelConnectionDeepResults) As String(,)
                  ' Two header rows plus one row per equation: an upper bound of Q + 1 gives rows
                  ' 0 to Q + 1, with data at rows 2 to Q + 1.
                  Dim Q As Integer = v.RES.STIFFEQ.Count
                  Dim StiffenerResultTable As String(,) = New String(4, Q + 1) {}
                  Dim I As Integer
                  StiffenerResultTable(0, 0) = "Equation"
                  StiffenerResultTable(1, 0) = "Provided"
                  StiffenerResultTable(2, 0) = "Req. Tension"
                  StiffenerResultTable(3, 0) = "Req. Compression"
                  StiffenerResultTable(4, 0) = "Stiffeners"
                  I += 1
                  StiffenerResultTable(0, I) = "Name"
                  ' Units come from Project3D.GeneralInfo, since this method takes no
                  ' ProjectInformation argument.
                  StiffenerResultTable(1, I) = "Resistance (" & Project3D.GeneralInfo.UnitF & ")"
                  StiffenerResultTable(2, I) = "Force (" & Project3D.GeneralInfo.UnitF & ")"
                  StiffenerResultTable(3, I) = "Force (" & Project3D.GeneralInfo.UnitF & ")"
                  StiffenerResultTable(4, I) = "Required"
                  For Each St In v.RES.STIFFEQ
                        I += 1
                        StiffenerResultTable(0, I) = St.EquationName
                        StiffenerResultTable(1, I) = Math.Round(St.ResistanceProvided, Project3D.GeneralInfo.RoundF)
                        StiffenerResultTable(2, I) = Math.Round(St.StiffenerForceReqT, Project3D.GeneralInfo.RoundF)
                        StiffenerResultTable(3, I) = Math.Round(St.StiffenerForceReqC, Project3D.GeneralInfo.RoundF)

                        ' -1 marks an equation that does not apply, and the numbers already
                        ' written are overwritten with N/A. 0 and 1 map to No and Yes; any other
                        ' value leaves the Stiffeners cell unset.
                        Select Case St.StiffenersRequired
                              Case = -1
                                    StiffenerResultTable(1, I) = "N/A"
                                    StiffenerResultTable(2, I) = "N/A"
                                    StiffenerResultTable(3, I) = "N/A"
                                    StiffenerResultTable(4, I) = "N/A"
                              Case 0
                                    StiffenerResultTable(4, I) = "No"
                              Case 1
                                    StiffenerResultTable(4, I) = "Yes"
                        End Select
                  Next
                  Return StiffenerResultTable
            End Function

            Public Function HasStubConnection(ByRef P3 As Project3D_Deep) As Boolean
                  ' Only strut connections (type 0) can carry a stub, and waler-to-waler
                  ' connections return False. Any other type reaches the end of the function and
                  ' returns the Boolean default, False.
                  Select Case Me.STRUT_TAG_TYPE
                        Case = 0
                              'Strut
                              Dim S3 As Strut3DD = Strut3DD.ReturnFromTag(P3.Struts3D, Me.STRUT_TAG)
                              Return HasStubConnection(S3, P3)
                        Case = 1
                              'Waler on waler to waler connection
                              Return False
                  End Select
            End Function

            Public Function HasStubConnection(ByRef S3 As Strut3DD, ByRef P3 As Project3D_Deep) As Boolean
                  ' Beam type 0 on the strut entry at SP_Index rules out a stub before the
                  ' connection type is checked.
                  Dim tp = P3.Struts(S3.SP_Index).BM.Type
                  If tp <> 0 Then
                        'Frm S3 OK
                  Else
                        Return False
                  End If
                  ' Connection beam types 1, 2 and 3 have a stub; type 0 and any unlisted value do
                  ' not.
                  Select Case Me.ConnectionBeamType
                        Case Is = 0
                              'Structural profiles are used instead of SOLDIER piles/steel connections
                              Return False
                        Case Is = 1
                              'SOLIER PILE AND BOLTED FACE PLATES [RC]
                              Return True
                        Case Is = 2, 3
                              'Soldier Pile RESTRAINED with plates[S]
                              'Soldier Pile on the bottom flange of beam [S]
                              Return True
                  End Select
                  Return False
            End Function

            Public Function ConnectionDepthLimit(ByRef W As List(Of WaleSegment), ByRef WLS() As WaleSection, ByRef P3 As Project3D_Deep) As Double
                  Dim WI As WaleSegment = WaleSegment.ReturnFromTag(W, Me.WALER_TAG)
                  ' The default limit is the flange width bf of the waler's section. It remains
                  ' the result for waler-to-waler connections and when no bearing plate is found.
                  ConnectionDepthLimit = WLS(WI.WL_Index).BM.bf
                  Select Case Me.STRUT_TAG_TYPE
                        Case = 0
                              'Strut
                              Dim S3 As Strut3DD = Strut3DD.ReturnFromTag(P3.Struts3D, STRUT_TAG)
                              Dim bp As BearingPlate
                              'first attach to start or end side?> SP-> STRUT
                              If IsAtStartOfStrut(S3, W) Then
                                    bp = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, S3.AttachedStartPlateTag)
                              Else
                                    bp = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, S3.AttachedEndPlateTag)
                              End If
                              If Not bp Is Nothing Then ConnectionDepthLimit = bp.B
                        Case = 1
                              'Waler on waler to waler connection
                  End Select
            End Function

            Public Sub AddOrAdjustMatchingBasePlateWeld(ByRef Lweld As Double, ByRef LOCATION As Integer, OptResetIfNotFound As Boolean)
                  ' Keeps one base plate weld per side. An existing weld on LOCATION is updated in
                  ' place and keeps its thickness t; otherwise a new weld is added with thickness
                  ' BaseWeld.
                  If Not IncludesBasePlateWeldOnSide(LOCATION) Then
                        ' With the reset option, finding no weld on this side first clears every
                        ' base plate weld, so the list ends holding only the new weld.
                        If OptResetIfNotFound = True Then
                              BasePlateWelds.Clear()
                        End If
                        Dim Tb As New Weld
                        Tb.Use = True
                        Tb.t = BaseWeld
                        Tb.L = Lweld
                        Tb.SideIndex = LOCATION
                        BasePlateWelds.Add(Tb)
                  Else
                        Dim Wz As Weld = ReturnMatchingBasePlateWeld(LOCATION)
                        Wz.Use = True
                        Wz.L = Lweld
                        Wz.SideIndex = LOCATION
                  End If
            End Sub

            ''' <summary>
            ''' Fills the section properties of a solid rectangular plate of depth D and thickness
            ''' tw. For D = 10 and tw = 1: Ixx = 83.33, Iyy = 0.833, Sxx = 16.67, Zxx = 25, A = 10,
            ''' J = 3.33, rX = 2.887, rY = 0.289. D and tw must be nonzero, since A = 0 makes the
            ''' radii of gyration 0/0.
            ''' </summary>
            Public Sub SetPlateBeamProperties(ByRef B As SteelBeam, ByRef D As Double, ByRef tw As Double)
                  B.Ixx = D ^ 3 * tw / 12
                  B.Iyy = D * tw ^ 3 / 12
                  B.Sxx = D ^ 2 * tw / 6
                  B.Syy = D * tw ^ 2 / 6
                  B.Zxx = D ^ 2 * tw / 4
                  B.Zyy = D * tw ^ 2 / 4
                  B.A = D * tw
                  ' J uses the thin-strip torsion constant D tw^3 / 3.
                  B.J = D * tw ^ 3 / 3
                  B.D = D
                  B.tw = tw
                  B.rX = Sqrt(B.Ixx / B.A)
                  B.rY = Sqrt(B.Iyy / B.A)
            End Sub

            Public Function ReturnStubStressColor(ByRef BaseColor As Color, ByRef MyN As Integer, ByRef MyDrawResults() As Boolean, ByRef Frame3DisCalculated As Boolean) As SolidBrush
                  ' Stress colouring applies only when the frame has been analysed, draw option 25
                  ' is on and results exist for stage MyN; otherwise the base colour is returned.
                  If Frame3DisCalculated = True Then
                        If MyDrawResults(25) = True Then
                              Dim MyRes As SteelConnectionDeepResults = SteelConnectionDeepResults.ReturnBasedOnStageNumber(RES, MyN)
                              If Not MyRes Is Nothing Then
                                    ' The colour follows the larger of the stub shear and member
                                    ' checks; the weld check does not affect it.
                                    Return New SolidBrush(ModMain.interpolatedColor(Math.Max(MyRes.RES.Stub_AxialShearStrengthCheck, MyRes.RES.Stub_AxialMemberStressCheck)))
                              End If
                        End If
                  End If
                  Return New SolidBrush(BaseColor)
            End Function

            Public Function ReturnDistanceForStub(ByRef MyI As ProjectInformation, ByRef S3 As Strut3DD, ByRef P3 As Project3D_Deep) As Double
                  ' The connector beam depth is only a starting value; the strut's plan width
                  ' replaces it before it is used.
                  Dim BD As Double = ConnectorBeam.D
                  Dim hyp As Double

                  Dim rads As Double = Abs(RAD(AngHOR))
                  BD = S3.PlanWidth(P3) * MyI.ConvLD
                  ' Takes half the converted strut width times the tangent of the absolute
                  ' horizontal angle, adds Stub_C, then converts by ConvDX. E.g. a width of 12 and
                  ' tan = 0.5 give 3 + Stub_C; at zero angle the result is just Stub_C, converted.
                  hyp = 0.5 * BD * Tan(rads) + Stub_C  'VALID
                  hyp = hyp * MyI.ConvDX
                  Return hyp
            End Function

            Public Function ReturnWeldDescription() As String
                  ' Designations 0 and 1 map to electrode grades; any other value gives an empty
                  ' string.
                  Select Case Me.WeldDesignation
                        Case 0
                              Return "E70XX"
                        Case 1
                              Return "E80XX"
                  End Select
                  Return ""
            End Function
            Public Function ReturnCriticalStubStage() As SteelConnectionDeepResults
                  ' R starts at 0, so a stage is picked only if one of its ratios exceeds 0; if
                  ' none does, the result is Nothing.
                  Dim R As Double
                  Dim I As Integer = -1
                  For Each MyRes In RES
                        ' Either the member check or the weld check beating the running maximum
                        ' selects the stage, and R then takes the larger of the two. E.g. stage 1
                        ' (0.4, 0.6) sets R = 0.6, and stage 2 (0.5, 0.55) is skipped. Equal
                        ' ratios keep the earlier stage. The stub shear check is not considered
                        ' here.
                        If MyRes.RES.Stub_AxialMemberStressCheck > R Or MyRes.RES.Stub_WeldResistanceStressCheck > R Then
                              I = MyRes.Stage
                              R = Math.Max(R, MyRes.RES.Stub_AxialMemberStressCheck)
                              R = Math.Max(R, MyRes.RES.Stub_WeldResistanceStressCheck)
                        End If
                  Next
                  If I = -1 Then Return Nothing
                  ' The chosen stage is looked up again by its number rather than returned from
                  ' the loop.
                  Return SteelConnectionDeepResults.ReturnBasedOnStageNumber(RES, I)
            End Function
            Public Function ReturnCriticalStrutWeldStage() As SteelConnectionDeepResults
                  Dim R As Double
                  Dim I As Integer = -1
                  For Each MyRes In RES
                        ' Strict greater-than keeps the first stage when ratios tie.
                        If MyRes.RES.WeldsStressRatio > R Then
                              I = MyRes.Stage
                              R = MyRes.RES.WeldsStressRatio
                        End If
                  Next
                  If I = -1 Then Return Nothing
                  Return SteelConnectionDeepResults.ReturnBasedOnStageNumber(RES, I)
            End Function
            Public Function ReturnCriticalStiffenerStage() As SteelConnectionDeepResults
                  Dim R As Double
                  Dim I As Integer = -1
                  For Each MyRes In RES
                        ' Uses the stiffener stage summary ratio, with the same selection rule as
                        ' the other critical-stage finders.
                        If MyRes.RES.StiffStageSummary.StressCheck > R Then
                              I = MyRes.Stage
                              R = MyRes.RES.StiffStageSummary.StressCheck
                        End If
                  Next
                  If I = -1 Then Return Nothing
                  Return SteelConnectionDeepResults.ReturnBasedOnStageNumber(RES, I)
            End Function

            ''' <summary>
            ''' Places the connection's local geometry: each point of the stiffener ends, the
            ''' stiffener paths and the strut, connector and base plate weld paths is passed to
            ''' Rotate_Coordinates with THETArad about NREF, then shifted by DX, DY. Rotation comes
            ''' first because it pivots about NREF; shifting first would move points relative to the
            ''' pivot and change the result.
            ''' </summary>
            Public Sub TransposeAndRotate(ByRef DX As Double, ByRef DY As Double, ByRef NREF As NODE, ByRef THETArad As Double)
                  'rotate to orientate to point in direction of Direction
                  For Each Stiff In Stiffeners
                        Rotate_Coordinates(Stiff.N1.X, Stiff.N1.Y, NREF.X, NREF.Y, THETArad)
                        Rotate_Coordinates(Stiff.N2.X, Stiff.N2.Y, NREF.X, NREF.Y, THETArad)
                        Stiff.N1.X += DX
                        Stiff.N1.Y += DY
                        Stiff.N2.X += DX
                        Stiff.N2.Y += DY
                        For Each N In Stiff.Path
                              Rotate_Coordinates(N.X, N.Y, NREF.X, NREF.Y, THETArad)
                              N.X += DX
                              N.Y += DY
                        Next
                  Next
                  For Each Wi In StrutWelds
                        For Each NX In Wi.Path
                              Rotate_Coordinates(NX.X, NX.Y, NREF.X, NREF.Y, THETArad)
                              NX.X += DX
                              NX.Y += DY
                        Next
                  Next
                  For Each Wi In ConnectorWelds
                        For Each NX In Wi.Path
                              Rotate_Coordinates(NX.X, NX.Y, NREF.X, NREF.Y, THETArad)
                              NX.X += DX
                              NX.Y += DY
                        Next
                  Next
                  For Each Wi In BasePlateWelds
                        For Each NX In Wi.Path
                              Rotate_Coordinates(NX.X, NX.Y, NREF.X, NREF.Y, THETArad)
                              NX.X += DX
                              NX.Y += DY
                        Next
                  Next
            End Sub
            ''' <summary>
            ''' Keeps the first weld for each SideIndex and removes later duplicates, preserving the
            ''' order of the welds that remain. E.g. sides 1,2,1,2: I = 0 removes index 2, leaving
            ''' 1,2,2; the restart at I = 1 removes index 2, leaving 1,2; the next pass finds
            ''' nothing.
            ''' </summary>
            Public Sub RemoveDuplicateWelds()
                  Dim Start As Integer
                  ' Zero or one weld cannot hold duplicates.
                  If Not StrutWelds.Count > 1 Then Exit Sub
                  Dim Restart As Boolean
                  Do
                        Restart = False
                        For I = Start To StrutWelds.Count - 2
                              Dim BX As Boolean = False
                              ' Scans backward so that RemoveAt does not shift entries not yet
                              ' checked.
                              For II = StrutWelds.Count - 1 To I + 1 Step -1
                                    If StrutWelds(I).SideIndex = StrutWelds(II).SideIndex Then
                                          StrutWelds.RemoveAt(II)
                                          BX = True
                                    End If
                              Next
                              ' After a removal the For loop restarts from I + 1. Its upper bound,
                              ' Count - 2, was fixed when the loop began and would otherwise run
                              ' past the shorter list.
                              If BX Then
                                    Start = I + 1
                                    Restart = True
                                    Exit For
                              End If
                        Next
                  Loop While Restart
            End Sub

      End Class
      Partial Public Class SteelConnectionGenerator
            Public Shared Sub RegenAll(OptRegenWelds As Boolean, ByRef P3 As Project3D_Deep)
                  ' Runs in order: stale connections are pruned, strut connections are set at both
                  ' ends of every strut, then waler-to-waler connections are set.
                  RemoveNonMatchingConnections(P3.SteelConnections, P3.WaleSegments, P3.Struts3D)
                  SetForAllStruts(P3.SteelConnections, P3.WaleSegments, P3.Struts3D, P3.WallPerimeters, Project3D.GeneralInfo, P3.NODES, P3.NODES_VAR, OptRegenWelds, P3)
                  SetWalerToWalerConnections(P3.SteelConnections, P3)
            End Sub
            Public Shared Sub RemoveNonMatchingConnections(ByRef CL As List(Of SteelConnectionInstance), ByRef WLS As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD))
                  ' Any exception is swallowed, leaving the list filtered only up to the failing
                  ' entry.
                  Try
                        If CL.Count = 0 Then Exit Sub
                        Dim WL1, WL2 As WaleSegment
                        ' Walks backward so that removing entry Z does not shift entries still to
                        ' be checked.
                        For Z = CL.Count - 1 To 0 Step -1
                              With CL(Z)
                                    Select Case .STRUT_TAG_TYPE
                                          Case = 0
                                                Dim S_X As Strut3DD = Strut3DD.ReturnFromTag(S3, .STRUT_TAG)
                                                WL1 = WaleSegment.ReturnFromTag(WLS, .WALER_TAG)
                                                ' A strut connection is dropped when its strut tag
                                                ' or waler tag no longer resolves.
                                                If S_X Is Nothing Or WL1 Is Nothing Then
                                                      CL.RemoveAt(Z)
                                                      Continue For
                                                End If
                                                ' A link-section waler segment's connection is also
                                                ' dropped when the entry of WLS at its WL_Index has
                                                ' the steel pipe section type.
                                                If WL1.WalerSectionType = WALER_SECTION_TYPE.R_0_LINK_SECTION Then
                                                      If WLS(WL1.WL_Index).WalerSectionType = WaleBeamTypeENUM.R3_STEEL_PIPE_SECTION Then
                                                            CL.RemoveAt(Z)
                                                      End If
                                                End If
                                          ' For waler-to-waler connections STRUT_TAG names the
                                          ' second wale segment. The same missing-tag and
                                          ' link/pipe rules apply, checked on the WALER_TAG
                                          ' segment.
                                          Case = 1
                                                WL1 = WaleSegment.ReturnFromTag(WLS, .STRUT_TAG)
                                                WL2 = WaleSegment.ReturnFromTag(WLS, .WALER_TAG)
                                                If WL1 Is Nothing Or WL2 Is Nothing Then
                                                      CL.RemoveAt(Z)
                                                      Continue For
                                                End If
                                                If WL2.WalerSectionType = WALER_SECTION_TYPE.R_0_LINK_SECTION Then
                                                      If WLS(WL2.WL_Index).WalerSectionType = WaleBeamTypeENUM.R3_STEEL_PIPE_SECTION Then
                                                            CL.RemoveAt(Z)
                                                      End If
                                                End If
                                    End Select
                              End With
                        Next
                  Catch ex As Exception
                  End Try
            End Sub


            Public Shared Sub SetForAllStruts(ByRef CL As List(Of SteelConnectionInstance),
                                                ByRef WLS As List(Of WaleSegment),
                                                ByRef S3 As List(Of Strut3DD),
                                                ByRef WP As List(Of WallPerimeter),
                                                ByRef MyI As ProjectInformation, ByRef NN As NODE(), ByRef NV() As NODE_VAR,
                                                OptRegenWelds As Boolean, ByRef P3 As Project3D_Deep)
                  ' Each strut has its start connection set before its end connection, and
                  ' OptRegenWelds is passed through to both.
                  For Each SS In S3
                        SetStartStrutConnection(CL, WLS, SS, WP, MyI, NN, NV, OptRegenWelds, P3)
                        SetEndStrutConnection(CL, WLS, SS, WP, MyI, NN, NV, OptRegenWelds, P3)
                  Next
            End Sub

      End Class

End Module
