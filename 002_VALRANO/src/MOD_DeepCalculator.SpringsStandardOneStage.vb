Imports System.Math
Imports VALRANO.MOD_BoringClass
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MODsoils
Imports VALRANO.ModBorings
Imports VALRANO.MODwater
Imports Networker
Imports VALRANO.MOD_SoilZone
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_WallElements
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_StageClass
Imports VALRANO.MOD_SoilCodes
Partial Module MOD_DeepCalculator

    'MOD 6.7.18 - TRIANGULATION
    Public Sub SetUp_SoilSpringStandardPropCustomLayerLines_WitZones(ByVal MyB1 As Boring, ByRef MyW As WallResults, ByRef MyST As List(Of Stage), ByRef MyGWT As GroundWater, ByRef MySoils() As Soil, ByRef DS As DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)
        Dim J, k As Integer
        Dim kk As Integer = 1
        Dim L As Integer
        Dim MyB As New Boring(False)

        ' The caller's boring is copied so MyB1 itself is never written here; MyB is then
        ' overwritten by the equivalent boring at every stage below.
        MyB1.CopyTo(MyB, False, False)

        Dim NL As Integer = MyB.Nlayers()

        ' Index of the last stage, used as the upper bound of the activation and submerged loop.
        Dim IndxST As Integer = MyST.Count - 1

        'Set up the equivalent boring at left slope coordinates
        Dim equivalentBoring As New Boring(False)
        ' The left-side equivalent boring is built from the first layer line at the wall's x
        ' position (MyW.x).
        DS.LayerLines(0).GenerateEquivalentBoringAtX(0, MyW.x, DS, equivalentBoring, MySoils, P3)
        For J = 0 To MyST.Count - 1
            ' A fresh copy is taken each stage so zone adjustments made for one stage do not carry
            ' into the next.
            equivalentBoring.CopyTo(MyB, False, False)
            '
            MOD_SoilZone.SoilZone.AdjustBoringForZones(MyB, J, MyW.x, MySoils, DS.SoilZones)
            ' The stage index J is passed as MyN, so each spring's per-stage arrays are filled at
            ' slot J.
            Call Setup_LeftSoilSpringsStandardOneStage(MyB, MyW, MySoils, J, DS)
        Next

        'Set up the equivalent boring at right slope coordinates
        DS.LayerLines(0).GenerateEquivalentBoringAtX(0, MyST(0).SurfaceR(0).X, DS, equivalentBoring, MySoils, P3)
        ' The right-side boring uses the first point of stage 0's right surface, and every stage
        ' reuses that same x for both the boring and the zone adjustment.
        For J = 0 To MyST.Count - 1
            equivalentBoring.CopyTo(MyB, False, False)
            '
            MOD_SoilZone.SoilZone.AdjustBoringForZones(MyB, J, MyST(0).SurfaceR(0).X, MySoils, DS.SoilZones)
            ' This loop runs after the whole left loop, and nPoissonI, nPoissonJ and fDM7 are kept
            ' per node rather than per stage, so the values left in them come from the right-side
            ' call for the last stage.
            Call Setup_RightSoilSpringsStandardOneStage(MyB, MyW, MySoils, J, DS)
        Next

        'Deactivate springs above surface---------------------------------------------------------------------------------------
        For k = 0 To IndxST
            ' Left springs are compared against the last point of the stage's left surface (index
            ' L); right springs are compared against its first right point (m = 0).
            L = MyST(k).SurfaceL.GetUpperBound(0)
            Dim m As Integer = 0

            ' Left springs are tested against Z and right springs against Zexc. With a custom
            ' water surface, the left level is read at the wall x and the right level at this
            ' stage's first right-surface x.
            Dim Zgw As Double = MyST(k).Water.Z
            Dim Zexc As Double = MyST(k).Water.Zexc

            If MyST(k).Water.UseCustomSurface Then
                Zgw = MyST(k).Water.CustomSurface.Y_Surface(MyW.x)
                Zexc = MyST(k).Water.CustomSurface.Y_Surface(MyST(k).SurfaceR(0).X)
            End If

            For J = 0 To MyW.Nd
                ' Activation flags change only when CheckActivationsB is True; otherwise they keep
                ' their earlier values, while the submerged flags below are still reset every
                ' stage.
                If CheckActivationsB = True Then
                    ' Example with the left surface at Y = 50: a node at 48 gets both springs
                    ' active, a node at 52 gets both inactive, and a node at exactly 50 falls to
                    ' the equality case below.
                    If MyW.EL(J) < MyST(k).SurfaceL(L).Y Then
                        MyW.SpLI(J).IsActive(k) = True
                        MyW.SpLJ(J).IsActive(k) = True
                    End If
                    If MyW.EL(J) > MyST(k).SurfaceL(L).Y Then
                        MyW.SpLI(J).IsActive(k) = False
                        MyW.SpLJ(J).IsActive(k) = False
                    End If
                    'address one sided excavation problem---MOD Jan 21, 2019---------------------------------------------
                    If MyW.EL(J) = MyST(k).SurfaceL(L).Y Then
                        MyW.SpLI(J).IsActive(k) = False
                        MyW.SpLJ(J).IsActive(k) = True
                    End If

                    ' The right side follows the same three-way rule, measured against the first
                    ' point of the right surface.
                    If MyW.EL(J) < MyST(k).SurfaceR(m).Y Then
                        MyW.SpRI(J).IsActive(k) = True
                        MyW.SpRJ(J).IsActive(k) = True
                    End If
                    If MyW.EL(J) > MyST(k).SurfaceR(m).Y Then
                        MyW.SpRI(J).IsActive(k) = False
                        MyW.SpRJ(J).IsActive(k) = False
                    End If
                    'address one sided excavation problem----------MOD Jan 21, 2019---------------------------------------
                    If MyW.EL(J) = MyST(k).SurfaceR(m).Y Then
                        MyW.SpRI(J).IsActive(k) = False
                        MyW.SpRJ(J).IsActive(k) = True
                    End If
                End If

                'Set submerged status----------------------------------------------------------------------
                MyW.SpLI(J).IsSubmerged(k) = False
                MyW.SpLJ(J).IsSubmerged(k) = False
                ' Both flags are cleared first and set only for nodes strictly below the level, so
                ' a node exactly at the water level is not submerged.
                If MyW.EL(J) < Zgw Then
                    MyW.SpLI(J).IsSubmerged(k) = True
                    MyW.SpLJ(J).IsSubmerged(k) = True
                End If

                MyW.SpRI(J).IsSubmerged(k) = False
                MyW.SpRJ(J).IsSubmerged(k) = False
                ' Right springs use the excavation-side level; for example, with Zexc = 40, a node
                ' at 39 is submerged and a node at 40 is not.
                If MyW.EL(J) < Zexc Then
                    MyW.SpRI(J).IsSubmerged(k) = True
                    MyW.SpRJ(J).IsSubmerged(k) = True
                End If
                '---------------------------------------------------------------------------------------------------------------
            Next

            ' Any exception raised here is caught and ignored, so the loop still moves on to the
            ' next stage.
            Try
                If DS.WallElements IsNot Nothing Then
                    DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(k, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                End If
            Catch ex As Exception

            End Try
        Next

    End Sub

    Public Sub Setup_LeftSoilSpringsStandardOneStage(ByRef MyB As Boring, ByRef MyW As WallResults, ByRef MySoils() As Soil, ByRef MyN As Integer, ByRef DS As DesignSection)
        Dim kk As Integer
        Dim J As Integer

        Dim kk_Partner As Integer

        Dim NL As Integer = MyB.Nlayers()

        Dim kk1 As Integer = 1
        'Set left spring props-------------------------------------------------------------------------------------------------------------------------
        Dim UnitC As Double = 1000
        Dim UnitL As Double = 12 * 12
        ' The defaults above are replaced at once by project factors. For example, ConvC = 0.001
        ' gives UnitC = 1000, and ConvLD = 12 gives UnitL = 144.
        UnitC = 1 / DS.ProjectInfo.ConvC
        UnitL = DS.ProjectInfo.ConvLD ^ 2


        ' A single-layer boring gives every node the same properties. With more layers, each
        ' node's layer is found by walking the layer tops downward.
        Select Case NL
            Case 1
                ' Layers are indexed from 1, so kk1 = 1 is the only layer here.
                Try
                    For J = 0 To MyW.Nd
                        MyW.SpLI(J).SoilIndex(MyN) = MyB.MyLayers(kk1).LayerIndx
                        MyW.SpLJ(J).SoilIndex(MyN) = MyB.MyLayers(kk1).LayerIndx
                        MyW.SpLI(J).LayerIndex(MyN) = 1
                        MyW.SpLJ(J).LayerIndex(MyN) = 1
                        ' Only soils with SoilType 1 take their undrained flag from the soil; all
                        ' other soils start drained.
                        If MySoils(MyB.MyLayers(kk1).LayerIndx).SoilType = 1 Then
                            MyW.SpLI(J).InitialUndrained(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).IsUndrained
                            MyW.SpLJ(J).InitialUndrained(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).IsUndrained
                        Else
                            MyW.SpLI(J).InitialUndrained(MyN) = False
                            MyW.SpLJ(J).InitialUndrained(MyN) = False
                        End If
                        ' Unit weights are multiplied by ConvC through UnitC. For example, 120
                        ' with UnitC = 1000 is stored as 0.12.
                        MyW.SpLI(J).gT(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).gt / UnitC
                        MyW.SpLI(J).gD(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).gd / UnitC
                        ' The stored e50 is divided by 100, so a value of 2 becomes 0.02.
                        MyW.SpLI(J).e50(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).e50 / 100
                        ' The modulus is scaled by ConvC and by ConvLD squared. For example, 90
                        ' with UnitC = 1000 and UnitL = 144 becomes 90 / 1000 × 144 = 12.96.
                        MyW.SpLI(J).k(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).kReese / UnitC * UnitL
                        MyW.SpLI(J).OCR(0) = MyB.MyLayers(kk1).OCR
                        MyW.SpLI(J).Ko(MyN) = MyB.MyLayers(kk1).Ko
                        'Partner soil index and props
                        MyW.SpLJ(J).SoilIndex(MyN) = MyB.MyLayers(kk1).LayerIndx
                        MyW.SpLJ(J).gT(MyN) = MyW.SpLI(J).gT(MyN)
                        MyW.SpLJ(J).gD(MyN) = MyW.SpLI(J).gD(MyN)
                        MyW.SpLJ(J).e50(MyN) = MyW.SpLI(J).e50(MyN)
                        MyW.SpLJ(J).k(MyN) = MyW.SpLI(J).k(MyN)
                        MyW.SpLJ(J).OCR(0) = MyB.MyLayers(kk1).OCR
                        MyW.SpLJ(J).Ko(MyN) = MyW.SpLI(J).Ko(MyN)
                        'Poisson and other props
                        MyW.nPoissonI(J) = MySoils(MyB.MyLayers(kk1).LayerIndx).v
                        MyW.nPoissonJ(J) = MySoils(MyB.MyLayers(kk1).LayerIndx).v
                        MyW.SpLI(J).fDM7 = MySoils(MyB.MyLayers(kk1).LayerIndx).f
                        MyW.SpLJ(J).fDM7 = MySoils(MyB.MyLayers(kk1).LayerIndx).f
                        'Lateral modulus
                        MyW.SpLI(J).Kx(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).Kz
                        MyW.SpLJ(J).Kx(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).Kz
                    Next
                Catch ex As Exception
                    ' An error shows a message box with the exception text and ends the node loop
                    ' at the failing node; springs already written are kept.
                    MsgBox(ex.ToString, 0, Reports.lstr(5281))
                End Try
            Case Is > 1
                kk1 = 1
                'I connects to J i+1, the partner spring
                For J = 0 To MyW.Nd
                    'Check for New Layer
                    Do While kk1 + 1 <= NL
                        If MyW.EL(J) < MyB.MyLayers(kk1).EL And MyW.EL(J) > MyB.MyLayers(kk1 + 1).EL Then kk1 = kk1

                        ' The walk assumes nodes run top-down and layer tops fall as the index
                        ' rises. kk1 never moves back.
                        ' With <= here, a node on a boundary gives its J spring the layer below.
                        If MyW.EL(J) <= MyB.MyLayers(kk1 + 1).EL Then kk1 = kk1 + 1 Else Exit Do
                    Loop
                    ' The walk never raises kk1 past NL, so nodes below the last layer top take
                    ' the deepest layer.
                    kk1 = Min(kk1, NL)


                    If MySoils(MyB.MyLayers(kk1).LayerIndx).SoilType = 1 Then
                        MyW.SpLJ(J).InitialUndrained(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).IsUndrained
                    Else
                    End If

                    MyW.SpLJ(J).SoilIndex(MyN) = MyB.MyLayers(kk1).LayerIndx
                    MyW.SpLJ(J).LayerIndex(MyN) = kk1
                    MyW.SpLJ(J).SoilIndex(MyN) = MyB.MyLayers(kk1).LayerIndx
                    MyW.SpLJ(J).gT(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).gt / UnitC
                    MyW.SpLJ(J).gD(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).gd / UnitC
                    MyW.SpLJ(J).e50(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).e50 / 100
                    MyW.SpLJ(J).k(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).kReese / UnitC * UnitL
                    MyW.SpLJ(J).OCR(0) = MyB.MyLayers(kk1).OCR
                    MyW.SpLJ(J).Ko(MyN) = MyB.MyLayers(kk1).Ko
                    MyW.SpLJ(J).fDM7 = MySoils(MyB.MyLayers(kk1).LayerIndx).f
                    MyW.SpLJ(J).Kx(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).Kz
                    MyW.nPoissonJ(J) = MySoils(MyB.MyLayers(kk1).LayerIndx).v
                Next
                ' The walk restarts at the top layer for the I-spring pass.
                kk1 = 1
                For J = 0 To MyW.Nd
                    Do While kk1 + 1 <= NL
                        If MyW.EL(J) < MyB.MyLayers(kk1).EL And MyW.EL(J) >= MyB.MyLayers(kk1 + 1).EL Then kk1 = kk1
                        If MyW.EL(J) < MyB.MyLayers(kk1 + 1).EL Then kk1 = kk1 + 1 Else Exit Do
                    Loop
                    kk1 = Min(kk1, NL)

                    MyW.SpLI(J).SoilIndex(MyN) = MyB.MyLayers(kk1).LayerIndx
                    ' The layer position is stored together with the soil index so later stage
                    ' code can find the layer in the boring as well as the soil record.
                    MyW.SpLI(J).LayerIndex(MyN) = kk1
                    If MySoils(MyB.MyLayers(kk1).LayerIndx).SoilType = 1 Then
                        MyW.SpLI(J).InitialUndrained(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).IsUndrained
                    Else
                        MyW.SpLI(J).InitialUndrained(MyN) = False
                    End If
                    MyW.SpLI(J).SoilIndex(MyN) = MyB.MyLayers(kk1).LayerIndx
                    MyW.SpLI(J).gT(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).gt / UnitC
                    MyW.SpLI(J).gD(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).gd / UnitC
                    MyW.SpLI(J).e50(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).e50 / 100
                    MyW.SpLI(J).k(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).kReese / UnitC * UnitL
                    MyW.SpLI(J).OCR(0) = MyB.MyLayers(kk1).OCR
                    MyW.SpLI(J).Ko(MyN) = MyB.MyLayers(kk1).Ko
                    MyW.SpLI(J).fDM7 = MySoils(MyB.MyLayers(kk1).LayerIndx).f
                    MyW.SpLI(J).Kx(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).Kz
                Next
        End Select
        '-------------------------------------------------------------------------------------------------------------------------------------------
    End Sub
    ''' <summary>
    ''' Mirrors the left setup for the right springs SpRI and SpRJ, with the same unit conversion,
    ''' the same single-layer case and the same two-pass layer walk.
    ''' </summary>
    Public Sub Setup_RightSoilSpringsStandardOneStage(ByRef MyB As Boring, ByRef MyW As WallResults, ByRef MySoils() As Soil, ByRef MyN As Integer, ByRef DS As DesignSection)
        Dim kk As Integer
        Dim J As Integer

        Dim kk_Partner As Integer

        Dim NL As Integer = MyB.Nlayers()

        Dim kk1 As Integer = 1

        Dim UnitC As Double = 1000
        Dim UnitL As Double = 12 * 12
        ' The same project conversion factors are used as on the left side, so both sides store
        ' properties in matching units.
        UnitC = 1 / DS.ProjectInfo.ConvC
        UnitL = DS.ProjectInfo.ConvLD ^ 2
        'Set right spring props-------------------------------------------------------------------------------------------------------------------------
        Select Case NL
            Case 1
                Try
                    For J = 0 To MyW.Nd
                        MyW.SpRI(J).SoilIndex(MyN) = MyB.MyLayers(kk1).LayerIndx
                        MyW.SpRJ(J).SoilIndex(MyN) = MyB.MyLayers(kk1).LayerIndx
                        MyW.SpRI(J).LayerIndex(MyN) = 1
                        MyW.SpRJ(J).LayerIndex(MyN) = 1
                        If MySoils(MyB.MyLayers(kk1).LayerIndx).SoilType = 1 Then
                            MyW.SpRI(J).InitialUndrained(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).IsUndrained
                            MyW.SpRJ(J).InitialUndrained(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).IsUndrained
                        Else
                            MyW.SpRI(J).InitialUndrained(MyN) = False
                            MyW.SpRJ(J).InitialUndrained(MyN) = False
                        End If
                        MyW.SpRI(J).gT(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).gt / UnitC
                        MyW.SpRI(J).gD(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).gd / UnitC
                        MyW.SpRI(J).e50(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).e50 / 100
                        MyW.SpRI(J).k(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).kReese / UnitC * UnitL
                        MyW.SpRI(J).OCR(0) = MyB.MyLayers(kk1).OCR
                        MyW.SpRI(J).Ko(MyN) = MyB.MyLayers(kk1).Ko
                        'Partner soil index and props
                        MyW.SpRJ(J).SoilIndex(MyN) = MyB.MyLayers(kk1).LayerIndx
                        MyW.SpRJ(J).gT(MyN) = MyW.SpRI(J).gT(MyN)
                        MyW.SpRJ(J).gD(MyN) = MyW.SpRI(J).gD(MyN)
                        MyW.SpRJ(J).e50(MyN) = MyW.SpRI(J).e50(MyN)
                        MyW.SpRJ(J).k(MyN) = MyW.SpRI(J).k(MyN)
                        MyW.SpRJ(J).OCR(0) = MyB.MyLayers(kk1).OCR
                        MyW.SpRJ(J).Ko(MyN) = MyW.SpRI(J).Ko(MyN)
                        ' Kx is filled from the soil's Kz value for both springs.
                        MyW.SpRI(J).Kx(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).Kz
                        MyW.SpRJ(J).Kx(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).Kz
                        MyW.SpRI(J).SoilIndex(MyN) = MyB.MyLayers(kk1).LayerIndx
                        ' These writes replace the Poisson values the left setup stored for the
                        ' same node.
                        MyW.nPoissonI(J) = MySoils(MyB.MyLayers(kk1).LayerIndx).v
                        MyW.nPoissonJ(J) = MySoils(MyB.MyLayers(kk1).LayerIndx).v
                        MyW.SpRI(J).fDM7 = MySoils(MyB.MyLayers(kk1).LayerIndx).f
                        MyW.SpRJ(J).fDM7 = MySoils(MyB.MyLayers(kk1).LayerIndx).f
                    Next
                Catch ex As Exception
                    MsgBox(ex.ToString, 0, Reports.lstr(5281))
                End Try

            Case Is > 1
                kk1 = 1
                'J partner spring
                For J = 0 To MyW.Nd
                    'Check for New Layer
                    Do While kk1 + 1 <= NL
                        If MyW.EL(J) < MyB.MyLayers(kk1).EL And MyW.EL(J) > MyB.MyLayers(kk1 + 1).EL Then kk1 = kk1

                        ' With <=, a node on a boundary gives its J spring the layer below,
                        ' matching the left side.
                        If MyW.EL(J) <= MyB.MyLayers(kk1 + 1).EL Then kk1 = kk1 + 1 Else Exit Do
                    Loop
                    kk1 = Min(kk1, NL)


                    If MySoils(MyB.MyLayers(kk1).LayerIndx).SoilType = 1 Then
                        MyW.SpRJ(J).InitialUndrained(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).IsUndrained
                    Else
                    End If

                    MyW.SpRJ(J).SoilIndex(MyN) = MyB.MyLayers(kk1).LayerIndx
                    MyW.SpRJ(J).LayerIndex(MyN) = kk1
                    MyW.SpRJ(J).SoilIndex(MyN) = MyB.MyLayers(kk1).LayerIndx
                    MyW.SpRJ(J).gT(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).gt / UnitC
                    MyW.SpRJ(J).gD(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).gd / UnitC
                    MyW.SpRJ(J).e50(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).e50 / 100
                    MyW.SpRJ(J).k(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).kReese / UnitC * UnitL
                    MyW.SpRJ(J).OCR(0) = MyB.MyLayers(kk1).OCR
                    MyW.SpRJ(J).Ko(MyN) = MyB.MyLayers(kk1).Ko
                    MyW.SpRJ(J).fDM7 = MySoils(MyB.MyLayers(kk1).LayerIndx).f
                    MyW.SpRJ(J).Kx(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).Kz
                    MyW.nPoissonJ(J) = MySoils(MyB.MyLayers(kk1).LayerIndx).v
                Next
                'I connects to J+1, the partner spring
                kk1 = 1
                For J = 0 To MyW.Nd
                    Do While kk1 + 1 <= NL
                        If MyW.EL(J) < MyB.MyLayers(kk1).EL And MyW.EL(J) >= MyB.MyLayers(kk1 + 1).EL Then kk1 = kk1
                        If MyW.EL(J) < MyB.MyLayers(kk1 + 1).EL Then kk1 = kk1 + 1 Else Exit Do
                    Loop
                    ' Nodes deeper than the last layer top are held at the deepest layer.
                    kk1 = Min(kk1, NL)

                    MyW.SpRI(J).SoilIndex(MyN) = MyB.MyLayers(kk1).LayerIndx
                    MyW.SpRI(J).LayerIndex(MyN) = kk1
                    ' As on the left side, only SoilType 1 soils take their undrained flag from
                    ' the soil; other soils are set drained.
                    If MySoils(MyB.MyLayers(kk1).LayerIndx).SoilType = 1 Then
                        MyW.SpRI(J).InitialUndrained(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).IsUndrained
                    Else
                        MyW.SpRI(J).InitialUndrained(MyN) = False
                    End If
                    MyW.SpRI(J).SoilIndex(MyN) = MyB.MyLayers(kk1).LayerIndx
                    MyW.SpRI(J).gT(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).gt / UnitC
                    MyW.SpRI(J).gD(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).gd / UnitC
                    MyW.SpRI(J).e50(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).e50 / 100
                    MyW.SpRI(J).k(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).kReese / UnitC * UnitL
                    MyW.SpRI(J).OCR(0) = MyB.MyLayers(kk1).OCR
                    MyW.SpRI(J).Ko(MyN) = MyB.MyLayers(kk1).Ko
                    MyW.SpRI(J).fDM7 = MySoils(MyB.MyLayers(kk1).LayerIndx).f
                    MyW.SpRI(J).Kx(MyN) = MySoils(MyB.MyLayers(kk1).LayerIndx).Kz
                    MyW.nPoissonI(J) = MySoils(MyB.MyLayers(kk1).LayerIndx).v
                Next
        End Select

        '-------------------------------------------------------------------------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Chooses the strength setup for stage MyN by UseCustomLineMode; the choice is made on every
    ''' call.
    ''' </summary>
    Public Sub SetUp_SoilSpringStrengthsOneStage(ByRef MyN As Integer, ByRef MyB As Boring, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MyGWT As GroundWaterStageData, ByRef MySoils() As Soil, ByRef UserSoilCode1 As General_SoilCode, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef UseCustomLineMode As Boolean, ByRef Winst As WallInstance, ByRef Soils() As Soil, ByRef P3 As Project3D_Deep)
        If UseCustomLineMode = False Then
            ' The base routine does not receive the 3D project object.
            SetUp_SoilSpringStrengthsOneStage_BASE(MyN, MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, Windex, Winst, Soils)
        Else
            ' The custom-line routine gets the same arguments plus P3.
            SetUp_SoilSpringStrengthsOneStage_CustomLine(MyN, MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, Windex, Winst, Soils, P3)
        End If
    End Sub

End Module
