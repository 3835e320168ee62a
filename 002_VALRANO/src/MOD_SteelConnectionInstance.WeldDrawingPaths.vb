' Builds plan-view drawing paths for the welds of a steel strut connection, plus the welds of any
' connector stub, before the plan is drawn. The single method first sketches each strut weld as a
' small polygon in a local frame. The frame's origin is the strut face, X runs across the weld
' leg, and Y runs along the cut across the section. The polygons are then rotated to the waler
' angle and moved to the strut node. For connection beam type 1 it also builds four rectangular
' connector welds, orients them along the strut axis, and places them at the start or end node.
' Base plate welds are delegated last, on every call.
Imports BeamLib
Imports VALRANO.MOD_BuildingDEEP_Land.BuildingDEEP

Imports VALRANO.MOD_Bracings3D
Imports VALRANO.MOD_ExcavationProject
Imports VALRANO.MOD_HOEKPOOL
Imports VALRANO.MOD_Levels
Imports VALRANO.MOD_NavisWorks
Imports VALRANO.MOD_PileSections
Imports VALRANO.MOD_RC_Slab
Imports VALRANO.MOD_RoadProject
Imports VALRANO.MOD_Scaffolding
Imports VALRANO.MOD_SteelBeams
Imports VALRANO.MOD_SteelConnectionData
Imports VALRANO.MOD_SteelConnectionInstance
Imports VALRANO.MOD_SteelSheetPileData
Imports VALRANO.MOD_Strutting
Imports VALRANO.MOD_SupportingStructure
Imports VALRANO.MOD_Tubular
Imports VALRANO.MOD_TunnelEllipse
Imports VALRANO.MOD_TunnelSegmented
Imports VALRANO.MOD_Water
Imports DevExpress.XtraReports.UI
Imports FreshExceptions
Imports IfcSharedBldgElements
Imports MathNet.Numerics
Imports STRUSOFT_MATH_CLASSES
Imports STRUSOFT_STEEL_COMPONENTS

Partial Module MOD_SteelConnectionInstance


    Partial Public Class SteelConnectionGenerator

        ''' <summary>
        ''' Fills v.StrutWelds paths and v.ConnectorWelds from the strut, beam and waler geometry,
        ''' then calls SetBasePlateWeldsAndPaths. AngDIF is the skew between strut and waler in
        ''' radians, and lengths are scaled to drawing units by MyI.ConvDX. IsStart chooses which
        ''' strut end the connector welds attach to.
        ''' </summary>
        Public Shared Sub SetWeldDrawingPathsPlan(ByRef v As SteelConnectionInstance, ByRef S3 As Strut3DD, ByRef AngDIF As Double, IsStart As Boolean, ByRef MyI As ProjectInformation, ByRef AngRadWaler As Double, ByRef NSTR As MOD_Draw2DPlan.NODE, ByRef WSEG As WaleSegment, ByRef NODEPL As MOD_Draw2DPlan.NODE, ByRef P33 As Project3D_Deep)
            ' should be invokeed after dML draw has finished the model - before que drawing

            For Each W In v.StrutWelds
                ' Paths are only ever appended to with AddRange below, so they are emptied first;
                ' without this a repeated call would stack a second copy of every polygon onto the
                ' old one.
                W.Path.Clear()
            Next


            ' Only section type 0 builds strut weld paths. Any other value leaves every path
            ' empty, so the rotation loop skips them, but connector and base plate welds are still
            ' processed.
            Dim I As Integer = S3.StrutSectionType
            Dim PlateThk As Double, StiffThk As Double
            If I = 0 Then

                'Stubs

                Dim BM As SteelBeam
                ' Type None means the strut's own beam is welded. Otherwise the connector beam is
                ' used and forced to IsFlat, so it always takes the flat branches below.
                If v.ConnectionBeamType = SteelConnectionInstance.ConnectionBeamType_None Then
                    BM = P33.Struts(S3.SP_Index).BM
                Else
                    BM = v.ConnectorBeam
                    BM.IsFlat = True
                End If
                ' Beam types not listed here add no points, leaving every strut weld path empty.
                Select Case BM.Type
                    Case BeamType.WSection, BeamType.CircularPipe
                        If BM.IsFlat Then

                            ' A skewed cut crosses the section over a longer distance, so the
                            ' depth is divided by |cos(AngDIF)|. Example: BM.D = 300 and ConvDX =
                            ' 1 give D = 300 at AngDIF = 0 and D = 600 at 60°. A double division
                            ' by zero yields infinity rather than an error, so AngDIF must stay
                            ' clear of ±90°.
                            Dim D As Double = BM.D / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX
                            ' mD is the clear depth between the flanges (D minus both flange
                            ' thicknesses), projected the same way; the web-to-wall welds sit
                            ' inside it.
                            Dim mD As Double = (BM.D - 2 * BM.tf) / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX

                            For Each W In v.StrutWelds
                                ' tDist is the weld leg projected onto local X, and YDims is the
                                ' sideways shift of the far edge caused by the skew. YDims keeps
                                ' the sign of sin(AngDIF), so the skew direction decides whether
                                ' the far edge moves to +Y or -Y. Example: t = 8 at 60° gives
                                ' tDist = 4 and YDims ≈ 6.93.
                                Dim tDist As Double = W.t * Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX
                                Dim YDims As Double = W.t * Math.Sin(AngDIF) * MyI.ConvDX
                                Select Case W.SideIndex

                                    ' Trapezoid across the full width. At X = 0 it spans ±WD/2,
                                    ' the section plus one weld size each side; at X = tDist it
                                    ' spans ±D/2 shifted by YDims. Example: D = 300, t = 8, AngDIF
                                    ' = 0 give (0,158), (0,-158), (8,-150), (8,150).
                                    Case enum_Connector_Pos.TfTop
                                        Dim WD As Double = D + 2 * W.t * MyI.ConvDX
                                        Dim PTS As New List(Of Node3D)

                                        PTS.Add(New Node3D With {.X = 0, .Y = 0.5 * WD})
                                        PTS.Add(New Node3D With {.X = 0, .Y = -0.5 * WD})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims - 0.5 * D})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims + 0.5 * D})
                                        W.Path.AddRange(PTS)
                                    ' Triangle on the -Y edge only: from the section edge at -D/2
                                    ' out to -WD/2 at the face, closing at the far edge point.
                                    Case enum_Connector_Pos.StiffTop
                                        Dim PTS As New List(Of Node3D)

                                        Dim WD As Double = D + 2 * W.t * MyI.ConvDX
                                        PTS.Add(New Node3D With {.X = 0, .Y = -0.5 * D})
                                        PTS.Add(New Node3D With {.X = 0, .Y = -0.5 * WD})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims - 0.5 * D})
                                        W.Path.AddRange(PTS)
                                    ' Triangle inside the flanges on the -Y side. WD here is
                                    ' smaller than mD by two weld sizes, so the weld runs from the
                                    ' clear edge inward rather than outward.
                                    Case enum_Connector_Pos.WebToWallLeft_EdgeLeft
                                        Dim PTS As New List(Of Node3D)
                                        Dim WD As Double = mD - 2 * W.t * MyI.ConvDX
                                        PTS.Add(New Node3D With {.X = 0, .Y = -0.5 * mD})
                                        PTS.Add(New Node3D With {.X = 0, .Y = -0.5 * WD})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims - 0.5 * mD})
                                        W.Path.AddRange(PTS)
                                    ' Mirror of the left web-to-wall triangle, on the +Y side with
                                    ' positive offsets.
                                    Case enum_Connector_Pos.WebToWallRight_EdgeRight
                                        Dim PTS As New List(Of Node3D)
                                        Dim WD As Double = mD - 2 * W.t * MyI.ConvDX
                                        PTS.Add(New Node3D With {.X = 0, .Y = 0.5 * mD})
                                        PTS.Add(New Node3D With {.X = 0, .Y = 0.5 * WD})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims + 0.5 * mD})
                                        W.Path.AddRange(PTS)
                                    ' Mirror of StiffTop, on the +D/2 edge.
                                    Case enum_Connector_Pos.StiffBottom
                                        Dim PTS As New List(Of Node3D)
                                        Dim WD As Double = D + 2 * W.t * MyI.ConvDX
                                        PTS.Add(New Node3D With {.X = 0, .Y = 0.5 * D})
                                        PTS.Add(New Node3D With {.X = 0, .Y = 0.5 * WD})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims + 0.5 * D})
                                        W.Path.AddRange(PTS)

                                    ' Trapezoid of the weld's own length W.L centred on Y = 0 and
                                    ' independent of the section depth. Example: W.L = 100 and
                                    ' ConvDX = 1 give ±50 at X = 0 and YDims ± 50 at X = tDist.
                                    Case enum_Connector_Pos.TfTopMid
                                        Dim PTS As New List(Of Node3D)
                                        Dim WL As Double = W.L * MyI.ConvDX * 0.5
                                        PTS.Add(New Node3D With {.X = 0, .Y = WL})
                                        PTS.Add(New Node3D With {.X = 0, .Y = -WL})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims - WL})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims + WL})
                                        W.Path.AddRange(PTS)
                                    ' Same geometry as TfTopMid; the two sides overlap in plan.
                                    Case enum_Connector_Pos.TfBottomMid
                                        Dim PTS As New List(Of Node3D)
                                        Dim WL As Double = W.L * MyI.ConvDX * 0.5
                                        PTS.Add(New Node3D With {.X = 0, .Y = WL})
                                        PTS.Add(New Node3D With {.X = 0, .Y = -WL})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims - WL})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims + WL})
                                        W.Path.AddRange(PTS)
                                End Select
                            Next
                        Else

                            ' When not flat, the cut crosses the flange width bf instead of the
                            ' depth, with the same 1/|cos| stretch.
                            Dim D As Double = BM.bf / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX
                            Dim mD As Double = BM.tw / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX

                            For Each W In v.StrutWelds
                                Dim tDist As Double = W.t * Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX
                                Dim YDims As Double = W.t * Math.Sin(AngDIF) * MyI.ConvDX
                                Select Case W.SideIndex
                                    ' Same trapezoid as the flat case, but sized from the flange
                                    ' width.
                                    Case enum_Connector_Pos.TfTop
                                        Dim WD As Double = D + 2 * W.t * MyI.ConvDX
                                        Dim PTS As New List(Of Node3D)

                                        PTS.Add(New Node3D With {.X = 0, .Y = 0.5 * WD})
                                        PTS.Add(New Node3D With {.X = 0, .Y = -0.5 * WD})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims - 0.5 * D})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims + 0.5 * D})
                                        W.Path.AddRange(PTS)
                                    ' In the non-flat case the stiffener welds use their own
                                    ' length W.L centred on Y = 0 rather than a section edge.
                                    Case enum_Connector_Pos.StiffTop
                                        Dim WL As Double = W.L * MyI.ConvDX * 0.5
                                        Dim PTS As New List(Of Node3D)
                                        PTS.Add(New Node3D With {.X = 0, .Y = WL})
                                        PTS.Add(New Node3D With {.X = 0, .Y = -WL})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims - WL})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims + WL})
                                        W.Path.AddRange(PTS)
                                    Case enum_Connector_Pos.StiffBottom
                                        Dim WL As Double = W.L * MyI.ConvDX * 0.5
                                        Dim PTS As New List(Of Node3D)
                                        PTS.Add(New Node3D With {.X = 0, .Y = WL})
                                        PTS.Add(New Node3D With {.X = 0, .Y = -WL})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims - WL})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims + WL})
                                        W.Path.AddRange(PTS)
                                    ' WebLeft and WebRight add no points here, so their paths stay
                                    ' empty and are skipped by the rotation loop.
                                    Case enum_Connector_Pos.WebLeft

                                    Case enum_Connector_Pos.WebRight
                                    ' Triangle just beyond the +Y flange tip. It runs from the
                                    ' widened edge WD/2 back to the tip at the face, then closes
                                    ' at the tip shifted by YDims.
                                    Case enum_Connector_Pos.TfTopMid
                                        Dim PTS As New List(Of Node3D)
                                        Dim WD As Double = BM.bf / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX + 2 * W.t * MyI.ConvDX
                                        PTS.Add(New Node3D With {.X = 0, .Y = 0.5 * WD})
                                        PTS.Add(New Node3D With {.X = 0, .Y = 0.5 * BM.bf / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims + 0.5 * BM.bf / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX})
                                        W.Path.AddRange(PTS)

                                    ' Mirror of TfTopMid, beyond the -Y flange tip.
                                    Case enum_Connector_Pos.TfBottomMid

                                        Dim PTS As New List(Of Node3D)
                                        Dim WD As Double = BM.bf / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX + 2 * W.t * MyI.ConvDX
                                        PTS.Add(New Node3D With {.X = 0, .Y = -0.5 * WD})
                                        PTS.Add(New Node3D With {.X = 0, .Y = -0.5 * BM.bf / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims - 0.5 * BM.bf / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX})
                                        W.Path.AddRange(PTS)
                                End Select
                            Next

                        End If
                    ' Channels only get the full-width TfTop trapezoid; every other weld side
                    ' keeps an empty path.
                    Case BeamType.UChannel
                        Dim D As Double = BM.D / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX

                        For Each W In v.StrutWelds
                            Select Case W.SideIndex
                                Case enum_Connector_Pos.TfTop
                                    Dim WD As Double = D + 2 * W.t * MyI.ConvDX
                                    Dim PTS As New List(Of Node3D)
                                    Dim tDist As Double = W.t * Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX
                                    Dim YDims As Double = W.t * Math.Sin(AngDIF) * MyI.ConvDX
                                    PTS.Add(New Node3D With {.X = 0, .Y = 0.5 * WD})
                                    PTS.Add(New Node3D With {.X = 0, .Y = -0.5 * WD})
                                    PTS.Add(New Node3D With {.X = tDist, .Y = YDims - 0.5 * D})
                                    PTS.Add(New Node3D With {.X = tDist, .Y = YDims + 0.5 * D})
                                    W.Path.AddRange(PTS)
                            End Select
                        Next

                    ' The flat tube repeats the flat W-section shapes except the web-to-wall
                    ' triangles, which are absent here.
                    Case BeamType.RectangularTube
                        If BM.IsFlat Then
                            Dim D As Double = BM.D / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX

                            For Each W In v.StrutWelds
                                Dim tDist As Double = W.t * Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX
                                Dim YDims As Double = W.t * Math.Sin(AngDIF) * MyI.ConvDX
                                Select Case W.SideIndex
                                    Case enum_Connector_Pos.TfTop
                                        Dim WD As Double = D + 2 * W.t * MyI.ConvDX
                                        Dim PTS As New List(Of Node3D)
                                        PTS.Add(New Node3D With {.X = 0, .Y = 0.5 * WD})
                                        PTS.Add(New Node3D With {.X = 0, .Y = -0.5 * WD})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims - 0.5 * D})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims + 0.5 * D})
                                        W.Path.AddRange(PTS)
                                    Case enum_Connector_Pos.StiffTop
                                        Dim PTS As New List(Of Node3D)
                                        Dim WD As Double = D + 2 * W.t * MyI.ConvDX
                                        PTS.Add(New Node3D With {.X = 0, .Y = -0.5 * D})
                                        PTS.Add(New Node3D With {.X = 0, .Y = -0.5 * WD})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims - 0.5 * D})

                                        W.Path.AddRange(PTS)
                                    Case enum_Connector_Pos.StiffBottom
                                        Dim PTS As New List(Of Node3D)
                                        Dim WD As Double = D + 2 * W.t * MyI.ConvDX
                                        PTS.Add(New Node3D With {.X = 0, .Y = 0.5 * D})
                                        PTS.Add(New Node3D With {.X = 0, .Y = 0.5 * WD})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims + 0.5 * D})
                                        W.Path.AddRange(PTS)
                                    ' As in the W-section branch, the web sides add no points.
                                    Case enum_Connector_Pos.WebLeft

                                    Case enum_Connector_Pos.WebRight
                                    Case enum_Connector_Pos.TfTopMid
                                        Dim PTS As New List(Of Node3D)
                                        Dim WL As Double = W.L * MyI.ConvDX * 0.5
                                        PTS.Add(New Node3D With {.X = 0, .Y = WL})
                                        PTS.Add(New Node3D With {.X = 0, .Y = -WL})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims - WL})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims + WL})
                                        W.Path.AddRange(PTS)
                                    Case enum_Connector_Pos.TfBottomMid
                                        Dim PTS As New List(Of Node3D)
                                        Dim WL As Double = W.L * MyI.ConvDX * 0.5
                                        PTS.Add(New Node3D With {.X = 0, .Y = WL})
                                        PTS.Add(New Node3D With {.X = 0, .Y = -WL})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims - WL})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims + WL})
                                        W.Path.AddRange(PTS)
                                End Select
                            Next
                        Else
                            ' The non-flat tube follows the non-flat W-section branch, using its
                            ' flange width bf.
                            Dim D As Double = BM.bf / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX

                            For Each W In v.StrutWelds
                                Dim tDist As Double = W.t * Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX
                                Dim YDims As Double = W.t * Math.Sin(AngDIF) * MyI.ConvDX
                                Select Case W.SideIndex
                                    Case enum_Connector_Pos.TfTop
                                        Dim WD As Double = D + 2 * W.t * MyI.ConvDX
                                        Dim PTS As New List(Of Node3D)
                                        PTS.Add(New Node3D With {.X = 0, .Y = 0.5 * WD})
                                        PTS.Add(New Node3D With {.X = 0, .Y = -0.5 * WD})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims - 0.5 * D})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims + 0.5 * D})
                                        W.Path.AddRange(PTS)
                                    Case enum_Connector_Pos.StiffTop
                                        Dim WL As Double = W.L * MyI.ConvDX * 0.5
                                        Dim PTS As New List(Of Node3D)
                                        PTS.Add(New Node3D With {.X = 0, .Y = WL})
                                        PTS.Add(New Node3D With {.X = 0, .Y = -WL})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims - WL})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims + WL})

                                        W.Path.AddRange(PTS)
                                    Case enum_Connector_Pos.StiffBottom
                                        Dim WL As Double = W.L * MyI.ConvDX * 0.5
                                        Dim PTS As New List(Of Node3D)
                                        PTS.Add(New Node3D With {.X = 0, .Y = WL})
                                        PTS.Add(New Node3D With {.X = 0, .Y = -WL})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims - WL})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims + WL})
                                        W.Path.AddRange(PTS)
                                    Case enum_Connector_Pos.WebLeft

                                    Case enum_Connector_Pos.WebRight
                                    Case enum_Connector_Pos.TfTopMid
                                        Dim PTS As New List(Of Node3D)
                                        Dim WD As Double = BM.bf / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX + 2 * W.t * MyI.ConvDX
                                        PTS.Add(New Node3D With {.X = 0, .Y = 0.5 * WD})
                                        PTS.Add(New Node3D With {.X = 0, .Y = 0.5 * BM.bf / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims + 0.5 * BM.bf / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX})
                                        W.Path.AddRange(PTS)

                                    Case enum_Connector_Pos.TfBottomMid

                                        Dim PTS As New List(Of Node3D)
                                        Dim WD As Double = BM.bf / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX + 2 * W.t * MyI.ConvDX
                                        PTS.Add(New Node3D With {.X = 0, .Y = -0.5 * WD})
                                        PTS.Add(New Node3D With {.X = 0, .Y = -0.5 * BM.bf / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX})
                                        PTS.Add(New Node3D With {.X = tDist, .Y = YDims - 0.5 * BM.bf / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX})
                                        W.Path.AddRange(PTS)

                                End Select
                            Next

                        End If
                End Select
            Else

            End If


            ' The local frames are built with X across the weld. Turning them by the waler angle
            ' minus π/2 aligns them with the waler; for example, AngRadWaler = π/2 gives Delta = 0
            ' and the paths are only translated.
            Dim Delta As Double = AngRadWaler - Math.PI / 2
            For Each W In v.StrutWelds
                ' Empty paths are skipped, so welds without a shape for this beam type or side
                ' stay empty instead of gaining a lone node.
                If W.Path.Count > 0 Then
                    Rotate_CoordinatesMult(W.Path, 0, 0, Delta)
                    ' Translation comes after rotation, so the turn happens about the local origin
                    ' at the strut face before the polygon is placed at NSTR.
                    Node3D.MoveList(W.Path, NSTR.X, NSTR.Y, NSTR.Z)
                End If
            Next

            ' Connector welds are rebuilt from scratch whenever a connection beam exists. For type
            ' 2 and above the list is only cleared and stays empty.
            If v.ConnectionBeamType > 0 Then

                v.ConnectorWelds.Clear()
                ' Only type 1 builds the four stub welds below.
                If v.ConnectionBeamType < 2 Then


                    Dim StartNod As List(Of MOD_Draw2DPlan.NODE) = New List(Of MOD_Draw2DPlan.NODE)
                    ' Plan end nodes of the strut. Both index 0 and index 1 are read below, so the
                    ' returned list must hold at least two nodes.
                    StartNod = S3.GetStartEndNodes(0, P33.NODES, MyI, P33.WaleSegments, False, P33, False, False)

                    ' DistStart is how far along the strut axis, from the end node, the stub welds
                    ' begin.
                    Dim DistStart As Double = v.ReturnDistanceForStub(MyI, S3, P33)
                    ' TipWidth is half the strut's plan width, and WeldWidth adds one connector
                    ' weld size outward. Example: plan width 400, ConnectorWeld 10 and ConvDX 1
                    ' give a weld band from Y = 200 to 210.
                    Dim TipWidth As Double = S3.PlanWidth(P33) * 0.5, WeldWidth As Double = TipWidth + v.ConnectorWeld * MyI.ConvDX
                    ' VL is the stub length in drawing units and the length of each weld rectangle
                    ' along local X.
                    Dim VL As Double = v.Stub_L * MyI.ConvDX

                    ' ±halfTw places the welds on both faces of the connector web; plan drawing
                    ' ignores Z, but the four paths stay distinct.
                    Dim halfTw As Double = v.ConnectorBeam.tw * MyI.ConvDX * 0.5

                    Dim PTs As New List(Of Node3D)()

                    ' Each rectangle runs from the strut edge out to the weld edge, from X = 0 to
                    ' VL. W1 is +Y on the +Z face, W2 is -Y on +Z, W3 is +Y on -Z and W4 is -Y on
                    ' -Z.
                    PTs.Add(New Node3D With {.X = 0, .Y = TipWidth, .Z = halfTw})
                    PTs.Add(New Node3D With {.X = 0, .Y = WeldWidth, .Z = halfTw})
                    PTs.Add(New Node3D With {.X = VL, .Y = WeldWidth, .Z = halfTw})
                    PTs.Add(New Node3D With {.X = VL, .Y = TipWidth, .Z = halfTw})
                    Dim W1 As New Weld
                    W1.Path.AddRange(PTs)

                    PTs = New List(Of Node3D)()

                    PTs.Add(New Node3D With {.X = 0, .Y = -TipWidth, .Z = halfTw})
                    PTs.Add(New Node3D With {.X = 0, .Y = -WeldWidth, .Z = halfTw})
                    PTs.Add(New Node3D With {.X = VL, .Y = -WeldWidth, .Z = halfTw})
                    PTs.Add(New Node3D With {.X = VL, .Y = -TipWidth, .Z = halfTw})
                    Dim W2 As New Weld
                    W2.Path.AddRange(PTs)

                    PTs = New List(Of Node3D)()

                    PTs.Add(New Node3D With {.X = 0, .Y = TipWidth, .Z = -halfTw})
                    PTs.Add(New Node3D With {.X = 0, .Y = WeldWidth, .Z = -halfTw})
                    PTs.Add(New Node3D With {.X = VL, .Y = WeldWidth, .Z = -halfTw})
                    PTs.Add(New Node3D With {.X = VL, .Y = TipWidth, .Z = -halfTw})
                    Dim W3 As New Weld
                    W3.Path.AddRange(PTs)

                    PTs = New List(Of Node3D)()

                    PTs.Add(New Node3D With {.X = 0, .Y = -TipWidth, .Z = -halfTw})
                    PTs.Add(New Node3D With {.X = 0, .Y = -WeldWidth, .Z = -halfTw})
                    PTs.Add(New Node3D With {.X = VL, .Y = -WeldWidth, .Z = -halfTw})
                    PTs.Add(New Node3D With {.X = VL, .Y = -TipWidth, .Z = -halfTw})
                    Dim W4 As New Weld
                    W4.Path.AddRange(PTs)

                    ' The order W1 to W4 fixes the list positions, by side and face, that any
                    ' consumer of ConnectorWelds sees.
                    v.ConnectorWelds.Add(W1)
                    v.ConnectorWelds.Add(W2)
                    v.ConnectorWelds.Add(W3)
                    v.ConnectorWelds.Add(W4)

                    'Move and rote paths for the connector welds


                    If IsStart Then

                        ' At the start end, local +X is turned to point from node 0 toward node 1,
                        ' into the strut. Node 0 is first pushed DistStart along that direction,
                        ' so the welds begin that far inside the strut.
                        Dim A As Double = FindAnglefromX(StartNod(0), StartNod(1))
                        StartNod(0) = OffSetNodeObj(StartNod(0), DistStart, A, 0)

                        ' Every path here was just filled with four points, but the same
                        ' rotate-then-move order as for the strut welds keeps the pivot at the
                        ' stub's local origin.
                        For Each W In v.ConnectorWelds
                            If W.Path.Count > 0 Then
                                Rotate_CoordinatesMult(W.Path, 0, 0, A)
                                Node3D.MoveList(W.Path, StartNod(0).X, StartNod(0).Y, StartNod(0).Z)
                            End If
                        Next

                    Else
                        ' At the other end the direction is reversed, from node 1 toward node 0,
                        ' so the stub again extends into the strut from that end.
                        Dim A As Double = FindAnglefromX(StartNod(1), StartNod(0))
                        StartNod(1) = OffSetNodeObj(StartNod(1), DistStart, A, 0)
                        For Each W In v.ConnectorWelds
                            If W.Path.Count > 0 Then
                                Rotate_CoordinatesMult(W.Path, 0, 0, A)
                                Node3D.MoveList(W.Path, StartNod(1).X, StartNod(1).Y, StartNod(1).Z)
                            End If
                        Next

                    End If


                End If

            Else
                ' With no connection beam, leftover connector welds from an earlier configuration
                ' are removed so they are not drawn.
                v.ConnectorWelds.Clear()
            End If
            ' Base plate welds are set on every call, whatever the section or connection type,
            ' using the waler segment and the plan node NODEPL.
            SetBasePlateWeldsAndPaths(v, S3, WSEG, P33.WaleSections, IsStart, AngRadWaler, MyI, NODEPL, P33.BearingPlates)


        End Sub


    End Class

End Module
