' Computes vertical effective stress at a point (X, Y) in a staged excavation section, plus
' helpers that return ground-surface elevation and surface slope angles. The SVE overloads choose
' a boring: the given one, or one built from the section's layer lines when custom lines are on.
' They call an SVE_BASE variant, then may add slab stress. SVE_BASE integrates layer unit weights
' from the surface down to Y, switches to gd above the water level ELW, subtracts u and adds
' water, field surcharges or RT-wall weight. Set_WallStresses_AtRest turns stored vertical
' stresses into at-rest spring stresses for one phase MyN.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Data.Odbc
Imports System
Imports System.Math
Imports System.Linq
Imports CBIOS4NET.MOD_MathNet
Imports CBIOS4NET
Imports MathNet.Numerics.Statistics
Imports CBIOS4NET.Transform
Imports DeepCode

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Picks the stage whose region contains X and returns the surface elevation there, using the
    ''' RT-wall form of Y_Surface when that stage's wall has UseRT_Wall set.
    ''' </summary>
    Public Function Y_SurfaceGeneral(ByRef MyN As Integer, ByRef X As Double, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep) As Double
        Dim sIndex As Integer
        Dim LastS As Integer
        Dim N As Integer

        ' Staging is indexed 0..LastS, so it must hold at least GetNumberOfWalls + 1 entries; with
        ' zero walls sIndex stays 0.
        LastS = DS.GetNumberOfWalls

        If LastS > 0 Then
            ' Takes the first stage whose right X limit is at or beyond X; e.g. limits 5 and 12
            ' with LastS = 1 give stage 0 for X = 3 and stage 1 for X = 8.
            For N = 0 To LastS
                If X <= DS.Staging(N).S(MyN).GetRightXLimit Then
                    sIndex = N
                    Exit For
                End If
            Next
            'As last stage
            If X > DS.Staging(LastS).S(MyN).GetRightXLimit Then
                ' When X lies past every right limit the loop leaves sIndex at 0, so this step
                ' moves it to the last stage; X = 20 with limits 5 and 12 gives stage 1.
                sIndex = LastS
            End If
        End If

        ' Both branches read the surface profile S(MyN) of the chosen stage, so phase MyN must
        ' exist in that stage.
        If DS.Staging(sIndex).MyWall.UseRT_Wall = False Then
            Y_SurfaceGeneral = Y_Surface(MyN, X, DS.Staging(sIndex).S(MyN), DS.Staging(sIndex).MyWall, P3, False)
        Else
            ' RT wall geometry is read from the selected stage.
            Y_SurfaceGeneral = Y_Surface(MyN, X, DS.Staging(sIndex).S(MyN), DS.Staging(sIndex).MyWall, DS.Staging(sIndex).RT_Wal, P3)
        End If

    End Function

    ''' <summary>
    ''' Vertical effective stress for a caller-supplied stage and wall without an RT wall: SVE_BASE
    ''' result plus optional slab stress, both at (X, Y) for phase MyN.
    ''' </summary>
    Public Function SVE(ByRef Slabs() As ConcreteSection, ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByVal ELW As Double, ByVal u As Double, ByRef MyST As Stage, ByRef MyB As Boring, ByRef MyW As WallInstance, ByVal AddWaterAboveY As Boolean, ByVal MyU As Integer, ByRef MySoils() As Soil, ByRef DS As DesignSection, ByRef IncludeFieldSurchargesB As Boolean, ByRef UseCustomLines As Boolean, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef IncludeSlabsB As Boolean, ByRef P3 As Project3D_Deep) As Double

        Dim Qs As Double
        Dim Qslab As Double
        Dim MyBcustom As Boring


        ' In custom-line mode MyBcustom is passed to GenerateEquivalentBoringAtX for position X
        ' and then used in place of MyB, so the layering can vary with X.
        If UseCustomLines Then
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, MyBcustom, MySoils, P3)
            Qs = SVE_BASE(MyN, X, Y, ELW, u, MyST, MyBcustom, MyW, AddWaterAboveY, MyU, MySoils, DS, IncludeFieldSurchargesB, P3)
        Else
            Qs = SVE_BASE(MyN, X, Y, ELW, u, MyST, MyB, MyW, AddWaterAboveY, MyU, MySoils, DS, IncludeFieldSurchargesB, P3)
        End If

        ' Slab stress is added after the ground stress and takes no part in the water or u
        ' handling inside SVE_BASE.
        If IncludeSlabsB Then
            Qslab = Slab_VerticalStressAtXZ(MyN, X, Y, DS, tempUserCode, Slabs)
            Qs += Qslab
        End If

        Return Qs

    End Function
    ''' <summary>
    ''' Same as the previous overload, but calls the RT-wall SVE_BASE. That variant takes no
    ''' field-surcharge flag and adds RT-wall weight when X falls within the wall's x range.
    ''' </summary>
    Public Function SVE(ByRef Slabs() As ConcreteSection, ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByVal ELW As Double, ByVal u As Double, ByRef MyST As Stage, ByRef MyB As Boring, ByRef MyW As WallInstance, ByVal AddWaterAboveY As Boolean, ByVal MyU As Integer, ByRef MySoils() As Soil, ByRef DS As DesignSection, ByRef R As RT_Wall, ByRef UseCustomLines As Boolean, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef IncludeSlabsB As Boolean, ByRef p3 As Project3D_Deep) As Double

        Dim Qs As Double
        Dim Qslab As Double
        Dim MyBcustom As Boring


        If UseCustomLines Then
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, MyBcustom, MySoils, p3)
            Qs = SVE_BASE(MyN, X, Y, ELW, u, MyST, MyBcustom, MyW, AddWaterAboveY, MyU, MySoils, DS, R, p3)
        Else
            Qs = SVE_BASE(MyN, X, Y, ELW, u, MyST, MyB, MyW, AddWaterAboveY, MyU, MySoils, DS, R, p3)
        End If

        If IncludeSlabsB Then
            Qslab = Slab_VerticalStressAtXZ(MyN, X, Y, DS, tempUserCode, Slabs)
            Qs += Qslab
        End If


        Return Qs
    End Function
    '
    Public Function SVE(ByRef Slabs() As ConcreteSection, ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByVal ELW As Double, ByVal u As Double, ByRef MyB As Boring, ByVal AddWaterAboveY As Boolean, ByVal MyU As Integer, ByRef MySoils() As Soil, ByRef DS As DesignSection, ByRef IncludeFieldSurchargesB As Boolean, ByRef UseCustomLineMode As Boolean, ByRef tempUserCode As General_SoilCode, Optional ByRef IncludeSlabsB As Boolean = False, Optional ByRef P3 As Project3D_Deep = Nothing) As Double
        Dim Qs As Double
        Dim Qslab As Double
        Dim T As Integer
        Dim MyBcustom As Boring
        ' Wall index T is the first entry returned by ListOfWallsAtX; if the list is empty T stays
        ' 0 and stage 0 is used.
        Dim result As List(Of Integer) = DS.ListOfWallsAtX(X, MyN)
        If result.Count > 0 Then
            T = result(0)
        End If

        ' Stage, wall and RT wall are all taken from Staging(T), so the caller only supplies the
        ' boring and water data.
        If UseCustomLineMode Then
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, MyBcustom, MySoils, P3)
            Try
                If DS.Staging(T).MyWall.UseRT_Wall = False Then
                    Qs = SVE_BASE(MyN, X, Y, ELW, u, DS.Staging(T).S(MyN), MyBcustom, DS.Staging(T).MyWall, AddWaterAboveY, MyU, MySoils, DS, IncludeFieldSurchargesB, P3)
                Else
                    Qs = SVE_BASE(MyN, X, Y, ELW, u, DS.Staging(T).S(MyN), MyBcustom, DS.Staging(T).MyWall, AddWaterAboveY, MyU, MySoils, DS, DS.Staging(T).RT_Wal, P3)
                End If
            Catch ex As Exception
                ' Any exception in the base calculation, such as a missing stage or phase, yields
                ' 0 ground stress; slab stress can still be added below.
                Qs = 0.0
            End Try
        Else
            Try
                If DS.Staging(T).MyWall.UseRT_Wall = False Then
                    Qs = SVE_BASE(MyN, X, Y, ELW, u, DS.Staging(T).S(MyN), MyB, DS.Staging(T).MyWall, AddWaterAboveY, MyU, MySoils, DS, IncludeFieldSurchargesB, P3)
                Else
                    Qs = SVE_BASE(MyN, X, Y, ELW, u, DS.Staging(T).S(MyN), MyB, DS.Staging(T).MyWall, AddWaterAboveY, MyU, MySoils, DS, DS.Staging(T).RT_Wal, P3)
                End If
            Catch ex As Exception
                Qs = 0.0
            End Try
        End If

        ' IncludeSlabsB defaults to False here, so slabs are skipped unless the caller asks for
        ' them.
        If IncludeSlabsB Then
            Qslab = Slab_VerticalStressAtXZ(MyN, X, Y, DS, tempUserCode, Slabs)
            Qs += Qslab
        End If

        Return Qs

    End Function


    ''' <summary>
    ''' Returns effective vertical stress at elevation Y. Total stress uses gt over the whole soil
    ''' column from the surface to Y, and the portion above ELW is reduced to gd. The sum is scaled
    ''' by ConvG, then u is subtracted. Water above the surface and field surcharges are added
    ''' afterwards. MyLayers is 1-based and EL is taken as each layer's top, decreasing with i.
    ''' </summary>
    Public Function SVE_BASE(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByVal ELW As Double, ByVal u As Double, ByRef MyST As Stage, ByRef MyB As Boring, ByRef MyW As WallInstance, ByVal AddWaterAboveY As Boolean, ByVal MyU As Integer, ByRef MySoils() As Soil, ByRef DS As DesignSection, ByRef IncludeFieldSurchargesB As Boolean, ByRef P3 As Project3D_Deep) As Double
        Dim Ysurf As Double
        Dim QA As Double
        Dim Qr As Double
        Dim Temp As Double
        Dim W As Double
        Dim Re As Double
        Dim H, i, index, index1, indexWater, L As Integer

        Dim ConvG As Double = 1000.0
        ' The local default of 1000 is replaced at once by the project's ConvG, which scales the
        ' unit-weight sums; u and the surcharge term are not multiplied by it.
        ConvG = DS.ProjectInfo.ConvG

        H = MyB.Nlayers 'N of layers

        ' Ysurf comes from the stage and wall passed in, not from the boring top, so excavation or
        ' fill relative to the boring is handled below.
        Ysurf = Y_Surface(MyN, X, MyST, MyW, P3, False)

        ' At or above the surface the soil term is 0; when AddWaterAboveY is set, the negative
        ' water head set here cancels the positive one added later, so the result is 0 up there.
        If Y >= Ysurf Then
            QA = 0.0
            If AddWaterAboveY = True Then
                If ELW > Ysurf Then QA = (-(ELW - Ysurf)) * DS.Staging(0).Water.g * ConvG
            End If
        Else
            ' Single-layer boring: the whole depth Ysurf - Y is first weighted with gt.
            If H = 1 Then
                QA = (Ysurf - Y) * MySoils(MyB.MyLayers(1).LayerIndx).gt * ConvG

                'Outside the soil
                If ELW < Ysurf And Y < ELW Then
                    ' Water lies between surface and Y, so the dry part Ysurf - ELW is reduced to
                    ' gd, for example Ysurf 10, ELW 7, Y 4 gives 3·gd + 3·gt.
                    QA -= (Ysurf - ELW) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd) * ConvG
                End If
                'Under water table
                If ELW < Y Then
                    ' Water is below Y, so the whole column above Y is weighted with gd.
                    QA -= (Ysurf - Y) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd) * ConvG
                End If

                ' In this branch u is subtracted after ConvG was already applied, matching the
                ' multi-layer branch.
                QA -= u


            Else
                index = 1
                index1 = 1
                indexWater = 1
                ' index ends at the last layer whose top is at or above Ysurf. index1 ends at the
                ' last layer whose top is above Y, and indexWater at the last layer whose top is
                ' above ELW. With tops 10, 6, 2 and Y = 4, index1 = 2.
                For i = 1 To H
                    Temp = MyB.MyLayers(i).EL
                    If Ysurf <= Temp Then
                        index = i
                    End If
                    If Y < Temp Then
                        index1 = i
                    End If
                    If ELW < Temp Then
                        indexWater = i
                    End If
                Next i
                QA = 0.0


                ' Sums gt from the boring top down to Y: with tops 10, 6, 2 and Y = 4 this is
                ' (10-6)·gt1 + (6-4)·gt2.
                If index1 > 1 Then
                    For i = 1 To index1 - 1
                        QA += (MyB.MyLayers(i).EL - MyB.MyLayers(i + 1).EL) * MySoils(MyB.MyLayers(i).LayerIndx).gt
                    Next

                    QA += (MyB.MyLayers(index1).EL - Y) * MySoils(MyB.MyLayers(index1).LayerIndx).gt
                Else
                    QA += (MyB.MyLayers(index1).EL - Y) * MySoils(MyB.MyLayers(index1).LayerIndx).gt
                End If

                'Da inizio scavo alla falda
                If Ysurf > MyB.MyLayers(1).EL Then
                    ' Surface above the boring top: the extra height is treated as layer 1
                    ' material.
                    QA += (Ysurf - MyB.MyLayers(1).EL) * MySoils(MyB.MyLayers(1).LayerIndx).gt
                End If

                Qr = 0.0
                ' Surface below the boring top: the weight from the boring top to Ysurf is
                ' removed. With tops 10, 6, 2 and Ysurf 8, index = 1 and Qr = (10-8)·gt1.
                If Ysurf < MyB.MyLayers(1).EL Then
                    If index > 1 Then
                        For i = 1 To index - 1
                            Qr += (MyB.MyLayers(i).EL - MyB.MyLayers(i + 1).EL) * MySoils(MyB.MyLayers(i).LayerIndx).gt

                        Next
                        'CORREZIONE TROVATA 03/05/2011
                        Qr += (MyB.MyLayers(index).EL - Ysurf) * MySoils(MyB.MyLayers(index).LayerIndx).gt
                    Else
                        Qr += (MyB.MyLayers(index).EL - Ysurf) * MySoils(MyB.MyLayers(index).LayerIndx).gt
                    End If

                    QA -= Qr

                End If

                W = 0.0
                ' Only when ELW lies below the surface and Y is below the surface is any part of
                ' the column above water reduced from gt to gd.
                If ELW < Ysurf And Y < Ysurf Then
                    L = MyB.Nlayers

                    If indexWater = 2 Then indexWater = indexWater

                    ' Each layer i up to indexWater contributes the overlap of its span with the
                    ' band between ELW and Ysurf that also lies above Y.
                    For i = 1 To indexWater

                        If (i < L) Then
                            ' Worked case: tops 10, 6, 2, Ysurf 8, ELW 5, Y 3 give 2 for layer 1
                            ' (8 to 6) and 1 for layer 2 (6 to 5), so W = 2·(gt1-gd1) +
                            ' 1·(gt2-gd2).
                            Re = Min(MyB.MyLayers(i).EL, Ysurf) - Max(Max(ELW, MyB.MyLayers(i + 1).EL), Y)
                        Else
                            Re = Min(MyB.MyLayers(i).EL, Ysurf) - Max(ELW, Y)
                        End If

                        ' Negative overlaps, for layers entirely below ELW or Y, are clipped to
                        ' zero so they never add weight back.
                        Re = Max(Re, 0.0)
                        W += Re * (MySoils(MyB.MyLayers(i).LayerIndx).gt - MySoils(MyB.MyLayers(i).LayerIndx).gd)
                    Next
                    'CORREZIONE TROVATA 03/05/2011

                    If Ysurf > MyB.MyLayers(1).EL Then W += (Ysurf - MyB.MyLayers(1).EL) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd)


                    QA -= W

                End If

                ' Unit-weight sums are scaled by ConvG before u, already in final units, is
                ' subtracted.
                QA = QA * ConvG - u

            End If 'Else single layer
        End If 'gt effective soil weigth

        If AddWaterAboveY = True Then
            ' Adds the water column above the surface for all points below it; above the surface
            ' it offsets the negative head set earlier.
            If ELW > Ysurf Then QA += (ELW - Ysurf) * DS.Staging(0).Water.g * ConvG
        End If

        'Apply New Surcharges (fields)
        If IncludeFieldSurchargesB = True Then
            ' An empty surcharge list adds nothing; otherwise the field surcharge at X is added
            ' unscaled, independent of Y.
            If (DS.Surcharges.Count = 0) Then
            Else
                Dim QS As Double
                QS = QfieldSuchargesAtX(MyN, X, DS.Surcharges)
                QA += QS
            End If
        End If

        Return QA

    End Function

    ''' <summary>
    ''' RT-wall variant of SVE_BASE: same soil and water terms, but the surface comes from the
    ''' RT-wall form of Y_Surface. No field surcharges are added, and the RT-wall section weight is
    ''' added when X lies within the wall.
    ''' </summary>
    Public Function SVE_BASE(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByVal ELW As Double, ByVal u As Double, ByRef MyST As Stage, ByRef MyB As Boring, ByRef MyW As WallInstance, ByVal AddWaterAboveY As Boolean, ByVal MyU As Integer, ByRef MySoils() As Soil, ByRef DS As DesignSection, ByRef R As RT_Wall, ByRef P3 As Project3D_Deep) As Double

        Dim Ysurf As Double
        Dim QA As Double
        Dim Qr As Double
        Dim Temp As Double
        Dim W As Double
        Dim Re As Double
        Dim H, i, index, index1, indexWater, L As Integer
        Dim QrtIN As Double
        Dim xmin, xmax As Double

        Dim ConvG As Double = 1000.0
        ConvG = DS.ProjectInfo.ConvG

        H = MyB.Nlayers 'N of layers

        ' The RT wall R is passed in so the surface elevation accounts for it.
        Ysurf = Y_Surface(MyN, X, MyST, MyW, R, P3)


        If Y >= Ysurf Then
            ' This variant sets no negative head above the surface, so with AddWaterAboveY and ELW
            ' > Ysurf a point above the surface still receives (ELW - Ysurf)·g·ConvG.
            QA = 0.0
        Else
            If H = 1 Then
                QA = (Ysurf - Y) * MySoils(MyB.MyLayers(1).LayerIndx).gt * ConvG

                'Outside the soil
                If ELW < Ysurf And Y < ELW Then
                    QA -= (Ysurf - ELW) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd) * ConvG
                End If
                'Under water table
                If ELW < Y Then
                    QA -= (Ysurf - Y) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd) * ConvG
                End If

                QA -= u
            Else
                index = 1
                index1 = 1
                indexWater = 1
                For i = 1 To H
                    Temp = MyB.MyLayers(i).EL
                    If Ysurf <= Temp Then
                        index = i
                    End If
                    If Y < Temp Then
                        index1 = i
                    End If
                    If ELW < Temp Then
                        indexWater = i
                    End If
                Next i
                QA = 0.0

                If index1 > 1 Then
                    For i = 1 To index1 - 1
                        QA += (MyB.MyLayers(i).EL - MyB.MyLayers(i + 1).EL) * MySoils(MyB.MyLayers(i).LayerIndx).gt
                    Next

                    QA += (MyB.MyLayers(index1).EL - Y) * MySoils(MyB.MyLayers(index1).LayerIndx).gt
                Else
                    QA += (MyB.MyLayers(index1).EL - Y) * MySoils(MyB.MyLayers(index1).LayerIndx).gt
                End If

                'Da inizio scavo alla falda
                If Ysurf > MyB.MyLayers(1).EL Then
                    QA += (Ysurf - MyB.MyLayers(1).EL) * MySoils(MyB.MyLayers(1).LayerIndx).gt
                End If

                Qr = 0.0
                If Ysurf < MyB.MyLayers(1).EL Then
                    If index > 1 Then
                        For i = 1 To index - 1
                            Qr += (MyB.MyLayers(i).EL - MyB.MyLayers(i + 1).EL) * MySoils(MyB.MyLayers(i).LayerIndx).gt

                        Next
                        'CORREZIONE TROVATA 03/05/2011
                        Qr += (MyB.MyLayers(index).EL - Ysurf) * MySoils(MyB.MyLayers(index).LayerIndx).gt
                    Else
                        Qr += (MyB.MyLayers(index).EL - Ysurf) * MySoils(MyB.MyLayers(index).LayerIndx).gt
                    End If

                    QA -= Qr

                End If

                W = 0.0
                If ELW < Ysurf And Y < Ysurf Then
                    L = MyB.Nlayers

                    If indexWater = 2 Then indexWater = indexWater

                    For i = 1 To indexWater

                        If (i < L) Then
                            Re = Min(MyB.MyLayers(i).EL, Ysurf) - Max(Max(ELW, MyB.MyLayers(i + 1).EL), Y)
                        Else
                            Re = Min(MyB.MyLayers(i).EL, Ysurf) - Max(ELW, Y)
                        End If

                        Re = Max(Re, 0.0)
                        W += Re * (MySoils(MyB.MyLayers(i).LayerIndx).gt - MySoils(MyB.MyLayers(i).LayerIndx).gd)
                    Next
                    'CORREZIONE TROVATA 03/05/2011

                    If Ysurf > MyB.MyLayers(1).EL Then W += (Ysurf - MyB.MyLayers(1).EL) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd)

                    QA -= W

                End If

                QA = QA * ConvG - u

            End If 'Else single layer
        End If 'gt effective soil weigth

        If AddWaterAboveY = True Then
            If ELW > Ysurf Then QA += (ELW - Ysurf) * DS.Staging(0).Water.g * ConvG
        End If

        'RT WAll
        QrtIN = 0.0
        ' R.x must have at least one element; its minimum and maximum bound the horizontal extent
        ' of the wall.
        xmin = R.x(0)   'min of x
        xmax = R.x(0)     'max of x
        For i = 0 To R.x.GetUpperBound(0)
            xmax = Max(xmax, R.x(i))
            xmin = Min(xmin, R.x(i))
        Next i
        ' Bounds are inclusive, so a point exactly on either edge of the RT wall still receives
        ' its weight.
        If X >= xmin And X <= xmax Then
            ' Adds the net section weight from RT_Wall_SectionW_NET, using the concrete unit
            ' weight of the wall's material, with 0.0 and True passed for the u and water-flag
            ' positions.
            QrtIN = RT_Wall_SectionW_NET(R, Project3D.Concrete(R.ConcMatIndex).g, X, True, MyN, Y, ELW, 0.0, MyST, MyB, MyW, True, MyU, MySoils, DS, P3)
            QA += QrtIN
        End If

        'RT WAll

        Return QA

    End Function

    ''' <summary>
    ''' Free-field version of SVE_BASE: no stage, wall or surcharges. The surface is the top of the
    ''' boring, and the water unit weight and ConvG come from the arguments.
    ''' </summary>
    Public Function SVE_BASE_BORING(ByVal Y As Double, ByVal ELW As Double, ByVal u As Double, ByRef MyB As Boring, ByVal AddWaterAboveY As Boolean, ByRef MySoils() As Soil, ByRef MyI As ProjectInformation, ByRef waterG As Double) As Double

        Dim Ysurf As Double
        Dim QA As Double
        Dim Qr As Double
        Dim Temp As Double
        Dim W As Double
        Dim Re As Double
        Dim H, i, index, index1, indexWater, L As Integer

        Dim ConvG As Double = 1000.0
        ConvG = MyI.ConvG

        H = MyB.Nlayers 'N of layers

        ' Because Ysurf equals the top of layer 1, the fill branch and the Qr excavation branch
        ' below never apply here, and index stays 1.
        Ysurf = MyB.MyLayers(1).EL

        If Y >= Ysurf Then
            QA = 0.0
            If AddWaterAboveY = True Then
                ' Above the boring top the negative head here and the positive head added later
                ' cancel, giving 0.
                If ELW > Ysurf Then QA = (-(ELW - Ysurf)) * waterG * ConvG
            End If
        Else
            If H = 1 Then
                QA = (Ysurf - Y) * MySoils(MyB.MyLayers(1).LayerIndx).gt * ConvG

                'Outside the soil
                If ELW < Ysurf And Y < ELW Then
                    QA -= (Ysurf - ELW) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd) * ConvG
                End If
                'Under water table
                If ELW < Y Then
                    QA -= (Ysurf - Y) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd) * ConvG
                End If

                QA -= u


            Else
                index = 1
                index1 = 1
                indexWater = 1
                For i = 1 To H
                    Temp = MyB.MyLayers(i).EL
                    If Ysurf <= Temp Then
                        index = i
                    End If
                    If Y < Temp Then
                        index1 = i
                    End If
                    If ELW < Temp Then
                        indexWater = i
                    End If
                Next i
                QA = 0.0


                If index1 > 1 Then
                    For i = 1 To index1 - 1
                        QA += (MyB.MyLayers(i).EL - MyB.MyLayers(i + 1).EL) * MySoils(MyB.MyLayers(i).LayerIndx).gt
                    Next

                    QA += (MyB.MyLayers(index1).EL - Y) * MySoils(MyB.MyLayers(index1).LayerIndx).gt
                Else
                    QA += (MyB.MyLayers(index1).EL - Y) * MySoils(MyB.MyLayers(index1).LayerIndx).gt
                End If

                'Da inizio scavo alla falda
                If Ysurf > MyB.MyLayers(1).EL Then
                    QA += (Ysurf - MyB.MyLayers(1).EL) * MySoils(MyB.MyLayers(1).LayerIndx).gt
                End If

                Qr = 0.0
                If Ysurf < MyB.MyLayers(1).EL Then
                    If index > 1 Then
                        For i = 1 To index - 1
                            Qr += (MyB.MyLayers(i).EL - MyB.MyLayers(i + 1).EL) * MySoils(MyB.MyLayers(i).LayerIndx).gt

                        Next
                        'CORREZIONE TROVATA 03/05/2011
                        Qr += (MyB.MyLayers(index).EL - Ysurf) * MySoils(MyB.MyLayers(index).LayerIndx).gt
                    Else
                        Qr += (MyB.MyLayers(index).EL - Ysurf) * MySoils(MyB.MyLayers(index).LayerIndx).gt
                    End If

                    QA -= Qr

                End If

                W = 0.0
                If ELW < Ysurf And Y < Ysurf Then
                    L = MyB.Nlayers

                    If indexWater = 2 Then indexWater = indexWater

                    For i = 1 To indexWater

                        If (i < L) Then
                            Re = Min(MyB.MyLayers(i).EL, Ysurf) - Max(Max(ELW, MyB.MyLayers(i + 1).EL), Y)
                        Else
                            Re = Min(MyB.MyLayers(i).EL, Ysurf) - Max(ELW, Y)
                        End If

                        Re = Max(Re, 0.0)
                        W += Re * (MySoils(MyB.MyLayers(i).LayerIndx).gt - MySoils(MyB.MyLayers(i).LayerIndx).gd)
                    Next
                    'CORREZIONE TROVATA 03/05/2011

                    If Ysurf > MyB.MyLayers(1).EL Then W += (Ysurf - MyB.MyLayers(1).EL) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd)


                    QA -= W

                End If

                QA = QA * ConvG - u

            End If 'Else single layer
        End If 'gt effective soil weigth

        If AddWaterAboveY = True Then
            If ELW > Ysurf Then QA += (ELW - Ysurf) * waterG * ConvG
        End If

        Return QA

    End Function

    Public Function Set_WallStresses_AtRest(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal LeftSpr As Boolean, ByVal RightSpr As Boolean)

        Dim N As Integer

        If LeftSpr = True Then
            ' LeftSpr and RightSpr let callers update one side only; springs on the other side
            ' keep their previous So.
            For N = 0 To MyW.Nd
                MyW.SpLI(N).So(MyN) = MyW.SvL(N, MyN) * MyW.SpLI(N).Ko(MyN)     'Soil withtout waterexcess
                MyW.SpLJ(N).So(MyN) = MyW.SvL(N, MyN) * MyW.SpLJ(N).Ko(MyN)     'Soil withtout waterexcess
            Next
        End If

        If RightSpr = True Then
            For N = 0 To MyW.Nd
                MyW.SpRI(N).So(MyN) = MyW.SvR(N, MyN) * MyW.SpRI(N).Ko(MyN)     'Soil withtout waterexcess
                MyW.SpRJ(N).So(MyN) = MyW.SvR(N, MyN) * MyW.SpRJ(N).Ko(MyN)     'Soil withtout waterexcess
            Next
        End If


    End Function

    ''' <summary>
    ''' Returns the slope angle in radians between the surface at X and the nearest surface vertex
    ''' on the chosen side. The left side's profile is searched first, then the other profile; if no
    ''' segment brackets X the result is 0.
    ''' </summary>
    Public Function SurfaceAngle_AtX(ByRef MyN As Integer, ByRef MyW As WallInstance, ByRef ST As Stage, ByRef LookLeft As Boolean, ByRef X As Double, ByRef P3 As Project3D_Deep) As Double
        'Find the point [(x1,Y1) (X2,Y2)  a sinistra o a destra del muro, restuisce l'angolo alpha relativo
        Dim Y1 As Double
        Dim Y2 As Double
        Dim X2 As Double
        Dim MaxIteration As Integer
        Dim I As Integer
        Dim Alpha As Double = 0.0


        Try

            ' Y1 is the reference height, so the angle is measured from the surface at X, not from
            ' a vertex.
            Y1 = Y_Surface(MyN, X, ST, MyW, P3, False)

            If LookLeft Then
                ' Looking left, a segment with X(I) < X ≤ X(I+1) is sought and its left vertex
                ' used, so X2 < X and the divisor cannot be zero.
                MaxIteration = ST.SurfaceL.GetUpperBound(0) - 1
                For I = 0 To MaxIteration
                    If ST.SurfaceL(I).X < X And ST.SurfaceL(I + 1).X >= X Then
                        X2 = ST.SurfaceL(I).X
                        Y2 = ST.SurfaceL(I).Y
                        GoTo FoundIt
                    End If
                Next
                'not found
                MaxIteration = ST.SurfaceR.GetUpperBound(0) - 1
                For I = 0 To MaxIteration
                    If ST.SurfaceR(I).X < X And ST.SurfaceR(I + 1).X >= X Then
                        X2 = ST.SurfaceR(I).X
                        Y2 = ST.SurfaceR(I).Y
                        GoTo FoundIt
                    End If
                Next

            Else
                MaxIteration = ST.SurfaceR.GetUpperBound(0) - 1
                For I = 0 To MaxIteration
                    ' Looking right, the bracket is X(I) ≤ X < X(I+1) and the right vertex is
                    ' used. For example, with vertex (5, 12) and Y1 = 10 at X = 2, Alpha =
                    ' atan(2/3) ≈ 0.588 rad.
                    If ST.SurfaceR(I).X <= X And ST.SurfaceR(I + 1).X > X Then
                        X2 = ST.SurfaceR(I + 1).X
                        Y2 = ST.SurfaceR(I + 1).Y
                        GoTo FoundIt
                    End If
                Next
                MaxIteration = ST.SurfaceL.GetUpperBound(0) - 1
                For I = 0 To MaxIteration
                    If ST.SurfaceL(I).X <= X And ST.SurfaceL(I + 1).X > X Then
                        X2 = ST.SurfaceL(I + 1).X
                        Y2 = ST.SurfaceL(I + 1).Y
                        GoTo FoundIt
                    End If
                Next
            End If

            ' Reached only when no segment on either profile brackets X; Alpha is still 0.
            GoTo NotFound

FoundIt:
            ' The distance is absolute, so a positive angle means the surface is higher at the
            ' found vertex than at X, whichever side was searched.
            Alpha = Math.Atan((Y2 - Y1) / Math.Abs(X2 - X))

        Catch ex As Exception

        End Try

NotFound:
        Return Alpha


    End Function


    ''' <summary>
    ''' Slope angle in radians of the chord between surface heights at X1 and X2; its sign follows
    ''' (Y2-Y1)/(X2-X1), so swapping X1 and X2 gives the same angle.
    ''' </summary>
    Public Function SurfaceAngle_X1X2(ByRef MyN As Integer, ByRef X1 As Double, ByRef X2 As Double, ByRef ST As Stage, ByRef MyW As WallInstance, ByRef P3 As Project3D_Deep) As Double
        'Find the angle tat the points X1 and X2

        Dim Y1 As Double
        Dim Y2 As Double
        Dim Alpha As Double

        Try

            Y1 = Y_Surface(MyN, X1, ST, MyW, P3, False)
            Y2 = Y_Surface(MyN, X2, ST, MyW, P3, False)

            ' With X1 = X2 the Double division gives an infinite or NaN ratio, so Atan returns
            ' ±π/2 or NaN.
            Alpha = Math.Atan((Y2 - Y1) / (X2 - X1))

        Catch ex As Exception

        End Try

        Return Alpha


    End Function


    ''' <summary>
    ''' Checks whether one side's surface profile is a single straight line; returns that flag and,
    ''' through AlphaRad, the line's angle, or 0 when it is not straight.
    ''' </summary>
    Public Function SingleStageSurfaceAlpha(ByRef AlphaRad As Double, ByRef ST As Stage, LookLeft As Boolean) As Boolean
        Dim SurfaceX() As Double
        Dim SurfaceY() As Double
        Dim I As Double
        Dim MaxIteration As Double
        Dim Compliant As Boolean
        Dim DLy As Integer

        DLy = 3
        Try
            If LookLeft = True Then
                ' Left side uses first minus last Y, right side last minus first, both over the
                ' absolute end-to-end width, so both angles are positive when the surface rises
                ' away from the wall.
                MaxIteration = ST.SurfaceL.GetUpperBound(0)
                AlphaRad = Math.Atan((ST.SurfaceL(0).Y - ST.SurfaceL(MaxIteration).Y) / Math.Abs(ST.SurfaceL(MaxIteration).X - ST.SurfaceL(0).X))

                ReDim SurfaceX(MaxIteration)
                ReDim SurfaceY(MaxIteration)

                For I = 0 To MaxIteration
                    SurfaceX(I) = ST.SurfaceL(I).X
                    SurfaceY(I) = ST.SurfaceL(I).Y
                Next I
                ' All vertices are tested against the line through the two end points, with DLy
                ' passed as the last argument.
                Compliant = PointsBelongToLine(ST.SurfaceL(0).X, ST.SurfaceL(0).Y, ST.SurfaceL(MaxIteration).X, ST.SurfaceL(MaxIteration).Y, SurfaceX, SurfaceY, DLy)

            Else
                MaxIteration = ST.SurfaceR.GetUpperBound(0)
                AlphaRad = Math.Atan((ST.SurfaceR(MaxIteration).Y - ST.SurfaceR(0).Y) / Math.Abs(ST.SurfaceR(MaxIteration).X - ST.SurfaceR(0).X))

                ReDim SurfaceX(MaxIteration)
                ReDim SurfaceY(MaxIteration)

                For I = 0 To MaxIteration
                    SurfaceX(I) = ST.SurfaceR(I).X
                    SurfaceY(I) = ST.SurfaceR(I).Y
                Next I
                Compliant = PointsBelongToLine(ST.SurfaceR(0).X, ST.SurfaceR(0).Y, ST.SurfaceR(MaxIteration).X, ST.SurfaceR(MaxIteration).Y, SurfaceX, SurfaceY, DLy)
            End If
        Catch ex As Exception

        End Try
        ' A failed check or an exception before Compliant is set leaves Compliant False, so
        ' AlphaRad is reset to 0 and False is returned.
        If Compliant = False Then AlphaRad = 0.0
        Return Compliant
    End Function
End Module
