' Each sensor-to-support link is turned into a design force from readings taken on a given date,
' and the linked anchor, strut or wale is checked under that force. The result holds utilisation
' ratios, capacities and a world position. Control runs from CalculateForProject3D through
' CalculateList to Calculate, and Calculate always calls ReturnDesignForce first. Anchors and
' struts are checked on working copies with the force applied at every stage, and their results
' are read at the last stage. Wales reuse the project's solved frame results at the current stage
' instead.
Imports VALRANO.MOD_Anchors3D
Imports VALRANO.MOD_Loads
Imports VALRANO.MOD_Struts3D
Imports VALRANO.MOD_Supports
Imports VALRANO.MOD_TiltMeter
Imports VALRANO.MOD_Wales3D

Module MOD_SensorSupportCalculator

    Public Class SensorSupportResult
        Public SUP_TYPE As Integer
        Public Index As Integer
        Public Force As Double
        Public RAT_STR As Double
        Public RAT_GEO As Double
        Public RAT_MAX As Double
        Public CAP_DES_STR As Double
        Public CAP_DES_GEO As Double
        Public CAP_ULT_STR As Double
        Public CAP_ULT_GEO As Double
        Public CAP_DES As Double
        Public CAP_ULT As Double
        Public POS As New Node3D
    End Class

    Public Class SensorSupportCalculator
        ''' <summary>
        ''' Shared switch that decides whether CalculateForProject3D recomputes the project's
        ''' results or only empties them.
        ''' </summary>
        Public Shared CalculateOnUpdatedDate As Boolean

        ''' <summary>
        ''' Replaces P3.SensorSupportResults with a fresh list when the switch is on; otherwise it
        ''' clears the existing list, so stale results never stay on display.
        ''' </summary>
        Public Shared Function CalculateForProject3D(ByRef P3 As Project3D_Deep, ByRef MyDate As Date, ByRef MyS As Saite)

            If CalculateOnUpdatedDate = True Then
                P3.SensorSupportResults = CalculateList(P3.SensorSupportConnectors, P3, MyDate, MyS)
                Exit Function
            End If

            P3.SensorSupportResults.Clear()

        End Function

        ''' <summary>
        ''' Builds a new list, so the caller's existing results are not changed until it is assigned
        ''' back.
        ''' </summary>
        Public Shared Function CalculateList(ByRef sl As List(Of SensorToSupportConnector), ByRef P3 As Project3D_Deep, ByRef MyDate As Date, ByRef MyS As Saite) As List(Of SensorSupportResult)
            Dim sr As New List(Of SensorSupportResult)
            For Each s In sl
                Dim R As SensorSupportResult = Calculate(s, P3, MyDate, MyS)
                ' Calculate returns Nothing when the tagged item, stage data or section type
                ' cannot be resolved, and such links are dropped rather than added as empty rows.
                If R Is Nothing Then Continue For
                sr.Add(R)
            Next

            Return sr


        End Function
        ''' <summary>
        ''' The design force is computed before the type dispatch. A link whose TYPE matches no case
        ''' still returns a row carrying Force and SUP_TYPE, with every other field at zero.
        ''' </summary>
        Public Shared Function Calculate(ByRef s As SensorToSupportConnector, ByRef P3 As Project3D_Deep, ByRef MyDate As Date, ByRef MyS As Saite) As SensorSupportResult
            Dim R As New SensorSupportResult
            Dim DesignForce As Double = ReturnDesignForce(s, P3, MyDate, MyS)
            R.Force = DesignForce
            R.SUP_TYPE = s.TYPE

            Select Case s.TYPE

                Case Is = OBJECT_TYPE.ANCHOR
                    Dim AIndex As Integer = Anchor3D.ReturnIndexFromTag(P3.Anchors3D, s.ITEM_TAG)
                    If AIndex < 0 Then Return Nothing

                    ' ns is the last stage index, taken from the upper bound of the anchor's
                    ' IsActive array; all checks and outputs below use this stage.
                    Dim ns As Integer = P3.Anchors3D(AIndex).IsActive.GetUpperBound(0)
                    ' The checks run on a copy so that forcing Fx and resizing stage arrays leave
                    ' the project's own anchor untouched.
                    Dim Anc As New Anchor3D(False, P3)

                    P3.Anchors3D(AIndex).CopyTo(Anc, True)
                    If Anc.MySupport Is Nothing Then Anc.MySupport = New Support
                    ' Stage arrays and result arrays are resized to ns before Fx is written, so
                    ' the loop below and PerformStructuralChecks can index every stage from 0 to
                    ' ns.
                    Redim_Support_Nstages(Anc.MySupport, ns, 0)
                    REDIM_Support_Results(ns, Anc.MySupport, False, P3.Slabs, P3.GeneralInfo)

                    ' The same sensor-derived force is imposed on every stage, replacing whatever
                    ' forces the copy carried.
                    For i As Integer = 0 To ns
                        Anc.MySupport.Fx(i) = DesignForce
                    Next

                    Anc.PerformStructuralChecks(AIndex, P3)

                    R.RAT_GEO = Anc.MySupport.StressCheckGEO(ns)
                    R.RAT_STR = Anc.MySupport.StressCheckSTR(ns)
                    R.RAT_MAX = Anc.MySupport.StressCheck(ns)

                    ' Only the first returned node is used, so the reported position is the
                    ' anchor's start point.
                    Dim NodeStartEnd As List(Of NODE) = P3.Anchors3D(AIndex).GetStartEndNodes(P3.DesignSections, P3.NODES, Nothing, P3.WaleSegments, P3.WallPerimeters, True, P3)

                    R.POS.X = NodeStartEnd(0).X
                    R.POS.Y = NodeStartEnd(0).Y
                    R.POS.Z = NodeStartEnd(0).Z

                    R.CAP_DES_GEO = Anc.MySupport.PallGEO(ns)
                    R.CAP_ULT_GEO = Anc.MySupport.PultGEO(ns)

                    R.CAP_DES_STR = Anc.MySupport.PallSTR(ns)
                    R.CAP_ULT_STR = Anc.MySupport.PultSTR(ns)

                    R.CAP_DES = Anc.MySupport.Pall(ns)
                    R.CAP_ULT = Anc.MySupport.Pult(ns)

                Case Is = OBJECT_TYPE.STRUT
                    Dim SIndex As Integer = MOD_Struts3D.Strut3DD.ReturnIndexFromTag(P3.Struts3D, s.ITEM_TAG)
                    If SIndex < 0 Then Return Nothing
                    Dim ns As Integer = P3.Struts3D(SIndex).IsActive.GetUpperBound(0)
                    Dim Str As New MOD_Struts3D.Strut3DD(False, P3)
                    P3.Struts3D(SIndex).CopyTo(Str, True)
                    If Str.MySupport Is Nothing Then Str.MySupport = New Support
                    Redim_Support_Nstages(Str.MySupport, ns, 0)
                    REDIM_Support_Results(ns, Str.MySupport, False, P3.Slabs, P3.GeneralInfo)

                    For i As Integer = 0 To ns
                        Str.MySupport.Fx(i) = DesignForce
                    Next

                    ' The design section is found through the strut's WL1_Index wale segment and
                    ' that segment's wall perimeter.
                    Dim ISEC As Integer = P3.WallPerimeters(P3.WaleSegments(Str.WL1_Index).WP_Index).DS_Index

                    Str.PerformStructuralChecks(P3.DesignSections(ISEC), SIndex, P3)

                    R.RAT_GEO = Str.MySupport.StressCheckGEO(ns)
                    R.RAT_STR = Str.MySupport.StressCheckSTR(ns)
                    R.RAT_MAX = Str.MySupport.StressCheck(ns)

                    Dim NodeStartEnd As List(Of NODE) = Str.GetStartEndNodes(ns, P3.NODES, P3.GeneralInfo, P3.WaleSegments, True, P3, False, False)


                    R.POS.X = NodeStartEnd(0).X
                    R.POS.Y = NodeStartEnd(0).Y
                    R.POS.Z = NodeStartEnd(0).Z

                    R.CAP_DES_GEO = Str.MySupport.PallGEO(ns)
                    R.CAP_ULT_GEO = Str.MySupport.PultGEO(ns)

                    R.CAP_DES_STR = Str.MySupport.PallSTR(ns)
                    R.CAP_ULT_STR = Str.MySupport.PultSTR(ns)

                    R.CAP_DES = Str.MySupport.Pall(ns)
                    R.CAP_ULT = Str.MySupport.Pult(ns)


                Case Is = OBJECT_TYPE.WALE


                    Dim WLIndex As Integer = WaleSegment.ReturnIndexFromTag(P3.WaleSegments, s.ITEM_TAG)
                    If WLIndex < 0 Then Return Nothing
                    ' Wales have no copy-and-recheck path here; they depend on stored frame
                    ' results, so nothing is reported until the 3D frame has been solved.
                    If P3.Frame3DisCalculated = False Then Return Nothing

                    Dim istage As Integer = P3.StageNumber

                    ' The position along the wale is taken from the first sensor connection only,
                    ' so the link needs at least one connection.
                    Dim X_Wale As Double = s.SENSOR_CONNECT(0).N3.x
                    Dim MyWale As WaleSegment = P3.WaleSegments(WLIndex)
                    Dim iAt As Integer = MyWale.Find_iAtX(X_Wale)

                    If iAt < 0 Then Return Nothing

                    ' The project stage is capped at the last stored result stage. For example,
                    ' with StageNumber 7 and results for stages 0 to 4, stage 4 is used.
                    istage = Math.Min(istage, MyWale.MyWaler.RES.GetUpperBound(0))

                    Dim MyL As New BeamLoad
                    ' Moment and shear are enveloped as the larger absolute end value of element
                    ' iAt, while the axial load comes from the sensor force.
                    MyL.Mx = Math.Max(Math.Abs(MyWale.MyWaler.RES(istage).MI(iAt)), Math.Abs(MyWale.MyWaler.RES(istage).MJ(iAt)))
                    MyL.Vx = Math.Max(Math.Abs(MyWale.MyWaler.RES(istage).VI(iAt)), Math.Abs(MyWale.MyWaler.RES(istage).VJ(iAt)))
                    MyL.P = DesignForce

                    Dim MyC As New Beam_Check
                    ' Unit effective-length and moment factors are assumed; the unbraced lengths
                    ' come from the solved results at that element and stage.
                    MyC.Kx = 1
                    MyC.Ky = 1
                    MyC.CmX = 1
                    MyC.CmY = 1
                    MyC.Cb = 1
                    MyC.AnB = 90
                    MyC.IncludeWeight = True
                    MyC.Lb = MyWale.MyWaler.RES(istage).Lub(iAt)
                    MyC.Lx = MyWale.MyWaler.RES(istage).Lux(iAt)
                    MyC.Ly = MyWale.MyWaler.RES(istage).Luy(iAt)

                    ' Only section type 0 is checked; any other wale section type drops the link.
                    Select Case MyWale.WalerSectionType
                        Case Is = 0

                            Dim ws As WaleSection = P3.WaleSections(MyWale.WS_Index)
                            Dim Mall As Double
                            Dim C As New MOD_SteelBeamCalculator.SteelBeamCalculator
                            Dim R_Cec1993_SteelBeam As New MyXML_Result
                            ' The axial force, moment and shear are all scaled by FS(iAt).
                            Mall = C.Mall_SteelBeam(ws.BM, SteelCodes(P3.DesignSections(0).MySteelCode), MyC, MyWale.MyWaler.RES(istage).FS(iAt) * MyL.P, P3.GeneralInfo.UnitSystem, MyWale.MyWaler.RES(istage).FS(iAt) * MyL.Mx, Nothing, False, ws.SteelMatIndex, R_Cec1993_SteelBeam, MyWale.MyWaler.RES(istage).FS(iAt) * MyL.Vx, P3.GeneralInfo)

                            ' Mall_SteelBeam above receives P, Mx and Vx each multiplied by
                            ' FS(iAt) and fills MyC, which supplies the capacity and ratios read
                            ' below.
                            Dim NodeStartEnd = MyWale.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
                            Dim DXTOT As Double = Node_Distance(NodeStartEnd(0), NodeStartEnd(1))
                            ' The point is found by linear interpolation from the start node,
                            ' using X_Wale as a distance along the wale. For example, X_Wale 2.5
                            ' on a 10-long wale from X 0 to X 20 gives X 5.
                            R.POS.X = NodeStartEnd(0).X + (X_Wale / DXTOT) * (NodeStartEnd(1).X - NodeStartEnd(0).X)
                            R.POS.Y = NodeStartEnd(0).Y + (X_Wale / DXTOT) * (NodeStartEnd(1).Y - NodeStartEnd(0).Y)
                            R.POS.Z = NodeStartEnd(0).Z + (X_Wale / DXTOT) * (NodeStartEnd(1).Z - NodeStartEnd(0).Z)

                            ' Pa is treated as the ultimate capacity and divided by FS to give the
                            ' design value. For example, Pa 600 with FS 1.5 gives 400. The same
                            ' pair is used for the GEO, STR and combined fields.
                            R.CAP_DES_GEO = MyC.Pa / (MyWale.MyWaler.RES(istage).FS(iAt))
                            R.CAP_ULT_GEO = MyC.Pa
                            R.CAP_DES_STR = MyC.Pa / (MyWale.MyWaler.RES(istage).FS(iAt))
                            R.CAP_ULT_STR = MyC.Pa
                            R.CAP_DES = MyC.Pa / (MyWale.MyWaler.RES(istage).FS(iAt))
                            R.CAP_ULT = MyC.Pa

                            ' The governing ratio is the larger of the combined check and the
                            ' shear check.
                            R.RAT_STR = Math.Max(MyC.StressCheck, MyC.StressCheckV)
                            R.RAT_MAX = Math.Max(MyC.StressCheck, MyC.StressCheckV)


                        Case Else
                            Return Nothing

                    End Select

            End Select

            Return R
        End Function

        ''' <summary>
        ''' Collects one value per usable sensor connection together with its PartialFactor, then
        ''' reduces the values by CALC_TYPE. Connections whose sensor is missing, has no reading on
        ''' MyDate, or has a negative channel index add nothing.
        ''' </summary>
        Public Shared Function ReturnDesignForce(ByRef s As SensorToSupportConnector, ByRef P3 As Project3D_Deep, ByRef MyDate As Date, ByRef MyS As Saite) As Double

            Dim ReturnValue As Double

            Dim iAtSensor As Integer = -1
            Dim vl As New List(Of Double)
            Dim pl As New List(Of Double)

            For Each SCON As SensorLocationConnection In s.SENSOR_CONNECT

                Dim F As Double = 0

                Dim S_Coll As SensorCollection = SensorCollection.SelectSensorByTag(SCON.SensorTag, MyS.Sensors)
                If S_Coll Is Nothing Then Continue For
                ' Negative means no reading matches MyDate, and that connection is skipped.
                Dim iAtSensorINTERNAL As Integer = S_Coll.ReturnReadingIndexOnDate(MyDate)

                If iAtSensorINTERNAL >= 0 Then
                    iAtSensor = iAtSensorINTERNAL
                Else
                    Continue For
                End If

                Select Case S_Coll.GeneralType
                    Case Is = ENUM_GENERAL_TYPE.LOAD_CELL

                        If SCON.ChannelIndex >= 0 Then
                            F = S_Coll.Readings(iAtSensor).READ(SCON.ChannelIndex).VALUE
                            vl.Add(F)
                            pl.Add(SCON.PartialFactor)
                        End If

                    Case Is = ENUM_GENERAL_TYPE.PorePressure
                        If SCON.ChannelIndex >= 0 Then
                            ' The raw channel is mapped to a processed-result channel, and the
                            ' value is read at the same reading index.
                            Dim iAtPress As Integer = S_Coll.ReturnProcessedResultChannelIndex(SCON.ChannelIndex)
                            If iAtPress < 0 Then Continue For
                            F = S_Coll.ProcessedData(iAtPress).val(iAtSensor)
                            vl.Add(F)
                            pl.Add(SCON.PartialFactor)
                        End If

                    Case Is = ENUM_GENERAL_TYPE.STRAIN_GAUGE

                        If SCON.ChannelIndex >= 0 Then
                            Dim iAtDF As Integer = S_Coll.ReturnProcessedResultChannelIndex(SCON.ChannelIndex)
                            If iAtDF < 0 Then Continue For
                            ' EA starts at zero and stays zero if the tagged item is not found, so
                            ' that gauge then contributes a force of 0.
                            Dim EA As Double

                            Select Case s.TYPE
                                Case Is = OBJECT_TYPE.ANCHOR
                                    Dim iAt As Integer = Anchor3D.ReturnIndexFromTag(P3.Anchors3D, s.ITEM_TAG)
                                    If iAt >= 0 Then EA = P3.Anchors3D(iAt).GetEA(P3.Tiebacks, P3.RebarSteel, P3.GeneralInfo)

                                Case Is = OBJECT_TYPE.STRUT
                                    Dim iAt As Integer = MOD_Struts3D.Strut3DD.ReturnIndexFromTag(P3.Struts3D, s.ITEM_TAG)
                                    If iAt >= 0 Then EA = P3.Struts3D(iAt).GetEA(P3)

                                Case Is = OBJECT_TYPE.WALE
                                    Dim iAt As Integer = MOD_Wales3D.WaleSegment.ReturnIndexFromTag(P3.WaleSegments, s.ITEM_TAG)
                                    If iAt >= 0 Then EA = P3.WaleSegments(iAt).Return_EA(P3.GeneralInfo, P3)

                            End Select

                            ' Force is the reading's DELTA multiplied by the member's axial
                            ' stiffness EA.
                            F = S_Coll.Readings(iAtSensor).READ(SCON.ChannelIndex).DELTA * EA

                            vl.Add(F)
                            pl.Add(SCON.PartialFactor)
                        End If


                End Select


            Next

            ' With no usable readings the force is 0.
            If vl.Count <= 0 Then Return ReturnValue

            Select Case s.CALC_TYPE
                ' The result is the largest magnitude and is always non-negative. For example,
                ' readings -120 and 80 give 120.
                Case Is = 0 'Max
                    For Each v As Double In vl
                        ReturnValue = Math.Max(Math.Abs(ReturnValue), Math.Abs(v))
                    Next

                ' This is a signed mean. For example, -120 and 80 give -20.
                Case Is = 1 'Average

                    Dim va As Double = 0

                    For Each v As Double In vl
                        va = va + v
                    Next

                    ReturnValue = va / vl.Count

                ' Each value is weighted by its partial factor. For example, values 100 and 200
                ' with factors 1 and 3 give (100 + 600) / 4 = 175.
                Case Is = 2 'Weighted

                    Dim ws As Double = 0
                    Dim wss As Double = 0

                    For ij = 0 To vl.Count - 1
                        ws = ws + vl(ij) * pl(ij)
                        wss = wss + pl(ij)
                    Next

                    ReturnValue = ws / wss

            End Select

            Return ReturnValue
        End Function

    End Class

End Module
